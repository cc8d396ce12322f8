Imports Bank_Reconciliation

Public Class ReconcileTests

    <Fact>
    Public Sub ReconcileMatchesPairsAndTotalsTheRest()
        Dim excel As New Host()
        Host.Rules(0, 6)
        excel.Reconcile()

        Assert.Equal({"Finished Process."}, excel.Messages)
        ' Rows that share a label form one pair, so grouping on column J gives the sample's two
        ' exact-amount pairs, of 200 and 500.
        Dim pairs = excel.Rows("Matched", 10).Where(Function(r) r(9) <> "").GroupBy(Function(r) r(9)).ToList()
        Assert.Equal({"200", "500"}, pairs.Select(Function(p) p.Max(Function(r) If(r(6) = "", r(7), r(6)))).OrderBy(Function(a) a.Length).ThenBy(Function(a) a))
        Assert.All(pairs, Sub(p) Assert.Equal({"BS", "GL"}, p.Select(Function(r) r(8)).OrderBy(Function(o) o)))
        Assert.All(pairs, Sub(p) Assert.Matches("^EQUAL AMOUNTS \d+$", p.Key))
        Dim unmatched = excel.Rows("Unmatched", 9)
        Assert.Equal({"Bank fee|15||BS", "Check 102||75|GL", "Deposit|120||GL"}, unmatched.Where(Function(r) r(8) <> "").Select(Function(r) String.Join("|", r(5), r(6), r(7), r(8))).OrderBy(Function(r) r))
        ' Total rows have no source. Here the bank is 500 - 200 - 15 = 285, the book is 500 + 120
        ' - 200 - 75 = 345, and the records are 285 + 120 - 75 + 15 = 345, so the difference is 0.
        Dim totals = unmatched.Where(Function(r) r(8) = "" AndAlso r(5) <> "").ToDictionary(Function(r) r(5), Function(r) r(6))
        Assert.Equal("285", totals("Balance per Bank Statement"))
        Assert.Equal("345", totals("Balance per Cash Book"))
        Assert.Equal("345", totals("Balance per Records"))
        Assert.Equal("0", totals("Difference"))
        Assert.True(CBool(excel.Sheet("Unmatched").Range("I1").Font.Bold))
        Assert.Equal("#,##0.00", CStr(excel.Sheet("Unmatched").Range("G" & (unmatched.Count + 1)).NumberFormat))
    End Sub

    <Fact>
    Public Sub RulesWithKeysPairOnlyRowsThatAgreeOnThem()
        Dim excel As New Host()
        ' Check 101's codes differ only in case and the bank deposit now carries 3:45 PM, yet both
        ' are expected to pair under the code and date rules.
        excel.Sheet("General Ledger").Range("D3").Value = "C101"
        excel.Sheet("Bank Statement").Range("D3").Value = "c101"
        excel.Sheet("Bank Statement").Range("A2").Value = #1/2/2024 3:45:00 PM#
        ' The fee now shares 1/30/2024 with the ledger's 120 deposit but not its amount, so it
        ' stays unpaired.
        excel.Sheet("Bank Statement").Range("A4").Value = #1/30/2024#
        Host.Rules(0, 3, 5)
        excel.Reconcile()

        Dim status = excel.Rows("Matched", 10).Select(Function(r) r(5) & "|" & r(8) & "|" & r(9)).OrderBy(Function(r) r)
        Assert.Equal({"Bank fee|BS|", "Check 101|BS|EQUAL AMOUNTS AND CODE 1", "Check 101|GL|EQUAL AMOUNTS AND CODE 1", "Check 102|GL|",
                      "Deposit|BS|EQUAL AMOUNTS AND DATE 1", "Deposit|GL|", "Deposit|GL|EQUAL AMOUNTS AND DATE 1"}, status)
        Assert.Equal("1/2/2024", excel.Rows("Matched", 10).Single(Function(r) r(5) = "Deposit" AndAlso r(8) = "BS")(0))
    End Sub

    <Fact>
    Public Sub PartialAmountsMatchOnEqualDates()
        Dim excel As New Host()
        ' With both checks on 1/5/2024 and the bank check raised to 275, one bank row equals the
        ' ledger's 200 + 75 on that day, and all three rows take the partial label.
        excel.Sheet("General Ledger").Range("A4").Value = #1/5/2024#
        excel.Sheet("Bank Statement").Range("A3").Value = #1/5/2024#
        excel.Sheet("Bank Statement").Range("G3").Value = 275
        Host.Rules(0, 10)
        excel.Reconcile()

        Assert.Equal({"Check 101|BS", "Check 101|GL", "Check 102|GL"}, excel.Rows("Matched", 10).Where(Function(r) r(9) = "PARTIAL WITH EQUAL DATES 1").Select(Function(r) r(5) & "|" & r(8)).OrderBy(Function(r) r))
        ' The three deposits and the bank fee reach Unmatched, whose column J stays wholly empty.
        Assert.Equal(4, excel.Rows("Unmatched", 10).Where(Function(r) r(8) <> "" AndAlso r(9) = "").Count())
        Assert.Equal(0.0, CDbl(excel.Sheet("Unmatched").Application.WorksheetFunction.CountA(excel.Sheet("Unmatched").Columns("J"))))

        ' A new copy reconciled under rule 6 alone gives back the two plain pairs, since Rules
        ' resets every box on the shared Matching Rules form.
        Dim later As New Host()
        Host.Rules(0, 6)
        later.Reconcile()
        Assert.Equal(4, later.Rows("Matched", 10).Where(Function(r) r(9) <> "").Count())
    End Sub

    <Fact>
    Public Sub TolerancePassesMatchCloseAmountsAndMarkSmallOnes()
        Dim excel As New Host()
        ' The bank deposit becomes 500.4, within 0.5 of the ledger's 500, and the fee becomes 0.3,
        ' below the tolerance.
        excel.Sheet("Bank Statement").Range("H2").Value = 500.4
        excel.Sheet("Bank Statement").Range("G4").Value = 0.3
        Host.Rules(0.5, 6, 12)
        excel.Reconcile()

        Dim status = excel.Rows("Matched", 10).ToDictionary(Function(r) r(0), Function(r) r(9))
        ' Cells with color index 3 are expected to be the amounts of both pairs, exact and
        ' tolerant alike, but not the 0.3 fee.
        Dim red = Enumerable.Range(2, status.Count).SelectMany(Function(r) {"G", "H"}.Where(Function(c) CInt(excel.Sheet("Matched").Range(c & r).Interior.ColorIndex) = 3).Select(Function(c) Host.Text(excel.Sheet("Matched").Range(c & r).Value)))
        Assert.Equal({"200", "200", "500", "500.4"}, red.OrderBy(Function(v) v))
        Assert.Equal("EQUAL AMOUNTS 1", status("1/5/2024"))
        Assert.Equal("EQUAL AMOUNTS WITH TOLERANCE 1", status("1/2/2024"))
        Assert.Equal("EQUAL AMOUNTS WITH TOLERANCE 1", status("1/3/2024"))
        Assert.Equal("AMOUNT LESS THAN TOLERANCE", status("1/31/2024"))
        Assert.Equal("", status("1/30/2024"))
    End Sub

    <Fact>
    Public Sub HighlightingMarksTheRowsOfEachGroupWithinTolerance()
        Dim excel As New Host()
        ' Each sheet gets three amounts 0.04 apart, so the ends of a run are 0.08 apart, past the
        ' 0.05 tolerance, yet all three are expected in yellow.
        For Each row In {"General Ledger|G6|10", "General Ledger|G7|10.04", "General Ledger|G8|10.08", "Bank Statement|H5|30", "Bank Statement|H6|30.04", "Bank Statement|H7|30.08"}
            Dim cells = row.Split("|"c)
            excel.Sheet(cells(0)).Range(cells(1)).Value = CDbl(cells(2))
        Next
        Host.Rules(0.05, 6, 12)
        excel.Reconcile()

        Dim matched = excel.Sheet("Matched")
        Dim yellow = Function(c As String) Enumerable.Range(2, excel.Rows("Matched", 10).Count).Where(Function(r) CInt(matched.Range(c & r).Interior.ColorIndex) = 6).Select(Function(r) Host.Text(matched.Range(c & r).Value))
        Assert.Equal({"10", "10.04", "10.08"}, yellow("G"))
        Assert.Equal({"30", "30.04", "30.08"}, yellow("H"))
    End Sub

    <Fact>
    Public Sub FailedChecksStopTheRunBeforeAnySheetIsMade()
        ' Each case breaks one input check: no rule, text in a debit cell, text in a date cell, an
        ' emptied bank statement, or a value in column K.
        Dim cases = New Dictionary(Of String, Action(Of Host)) From {
            {"Select some matching rule.", Sub(h) Host.Rules(0)},
            {"1 cell(s) in Debit or Credit Column with no numeric data in General Ledger Sheet.", Sub(h) h.Sheet("General Ledger").Range("G2").Value = "five hundred"},
            {"1 cell(s) with no date(s) in Bank Statement Sheet.", Sub(h) h.Sheet("Bank Statement").Range("A3").Value = "soon"},
            {"No data in Bank Statement Sheet.", Sub(h) h.Sheet("Bank Statement").Range("A2:I4").Clear()},
            {"Data out of range in General Ledger Sheet.", Sub(h) h.Sheet("General Ledger").Range("K7").Value = 1}}
        For Each c In cases
            Dim excel As New Host()
            Host.Rules(0, 6)
            c.Value.Invoke(excel)
            excel.Reconcile()
            Assert.Equal({c.Key}, excel.Messages)
            Assert.Equal({"General Ledger", "Bank Statement"}, excel.Names())
        Next

        Dim again As New Host()
        Host.Rules(0, 6)
        ' The second run finds Matched already there and refuses; Run clears Messages first, so
        ' only that refusal is compared.
        again.Reconcile()
        again.Reconcile()
        Assert.Equal({"Delete Matched Sheet." & vbCrLf & "If you want to keep this data, change the name of the sheet."}, again.Messages)
    End Sub

    <Fact>
    Public Sub TrialPeriodEndsAfterTwoRuns()
        Dim refused As Host = Nothing
        ' The refusal may come on any of the three presses, as the run count is kept in the
        ' application settings; every press before it must finish normally.
        For run = 1 To 3
            Dim excel As New Host()
            Host.Rules(0, 6)
            excel.Press(excel.Ribbon.ButtonConciliar)
            If excel.Messages.Contains("Finished your testing period." & vbCr & "Contact with us." & vbCr & "contact@mail.example") Then
                refused = excel
                Exit For
            End If
            Assert.Equal({"Finished Process."}, excel.Messages)
        Next
        Assert.NotNull(refused)
        Assert.True(Bank_Reconciliation.My.MySettings.Default.Ejecucion >= 2)

        ' After the refusal, a fresh copy ends with only the two input sheets after both the
        ' direct routine and the button, and the button repeats the refusal.
        Dim results As New Host()
        Host.Rules(0, 6)
        results.Reconcile()
        results.Press(results.Ribbon.ButtonConciliar)
        Assert.Equal(refused.Messages, results.Messages)
        Assert.Equal({"General Ledger", "Bank Statement"}, results.Names())
    End Sub

End Class
