''' <summary>
''' Checks the buttons that tidy the input sheets: clearing the workbook, clearing the active sheet,
''' and deleting rows that carry no amount. Each test opens its own copy of the sample through Host
''' and presses the ribbon button. The first test runs a reconcile and a statement beforehand, so
''' that there are result sheets to remove.
''' </summary>
Public Class PrepareTests

    <Fact>
    Public Sub ClearWorkbookLeavesTheFormattedInputSheets()
        Dim excel As New Host()
        Host.Rules(0, 6)
        excel.Reconcile()
        excel.Press(excel.Ribbon.ButtonReporte)
        excel.Press(excel.Ribbon.ButtonLimpiar)

        Assert.Equal({"General Ledger", "Bank Statement"}, excel.Names())
        For Each name In excel.Names()
            Assert.Empty(excel.Rows(name, 9))
            Assert.Equal({"DATE", "NR.", "TYPE", "CODE", "REFERENCE", "DESCRIPTION", "DEBIT", "CREDIT", "BALANCE"}, Enumerable.Range(1, 9).Select(Function(c) Host.Text(excel.Sheet(name).Cells(1, c).Value)))
            Assert.True(CBool(excel.Sheet(name).Range("I1").Font.Bold))
            Assert.Equal("m/d/yyyy", CStr(excel.Sheet(name).Range("A2").NumberFormat))
            Assert.Equal("#,##0.00", CStr(excel.Sheet(name).Range("H2").NumberFormat))
        Next
    End Sub

    <Fact>
    Public Sub ClearWorksheetEmptiesTheActiveSheetOnly()
        Dim excel As New Host()
        excel.Sheet("Bank Statement").Activate()
        excel.Press(excel.Ribbon.ButtonLimpiarHoja)

        Assert.Empty(excel.Rows("Bank Statement", 9))
        Assert.Equal("BALANCE", excel.Sheet("Bank Statement").Range("I1").Value)
        Assert.Equal(4, excel.Rows("General Ledger", 9).Count)
    End Sub

    <Fact>
    Public Sub DeleteEmptyRowsDropsRowsWithoutAmounts()
        Dim excel As New Host()
        Dim ledger = excel.Sheet("General Ledger")
        ' Rows 6 to 10 each have a description but no nonzero amount, and one of them has only
        ' text in column I, so all five must go.
        For Each row In {"6|||", "7|0|0|", "8||0|", "9|0||", "10|||x"}
            Dim cells = row.Split("|"c)
            ledger.Range("F" & cells(0)).Value = "empty " & cells(0)
            If cells(1) <> "" Then ledger.Range("G" & cells(0)).Value = CDbl(cells(1))
            If cells(2) <> "" Then ledger.Range("H" & cells(0)).Value = CDbl(cells(2))
            If cells(3) <> "" Then ledger.Range("I" & cells(0)).Value = cells(3)
        Next
        ' This filter on blank credits hides row 3, whose credit is 200, so the later checks show
        ' that the button leaves no filter and no hidden row.
        ledger.Range("A1:I10").AutoFilter(8, "=")
        ledger.Activate()
        excel.Press(excel.Ribbon.ButtonEliminarFilas)

        Assert.Equal({"Deposit|500|0", "Check 101|0|200", "Check 102|0|75", "Deposit|120|0"}, excel.Rows("General Ledger", 9).Select(Function(r) String.Join("|", r(5), r(6), r(7))))
        Assert.False(CBool(ledger.Range("A3").EntireRow.Hidden))
        Assert.False(CBool(ledger.AutoFilterMode))

        ' After the button throws on text in a debit cell, screen updating, events, alerts and
        ' automatic calculation must all be back on.
        ledger.Range("G2").Value = "n/a"
        Assert.ThrowsAny(Of Exception)(Sub() excel.Press(excel.Ribbon.ButtonEliminarFilas))
        Dim app = ledger.Application
        Assert.Equal({True, True, True, True}, {app.ScreenUpdating, app.EnableEvents, app.DisplayAlerts, app.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic})
    End Sub

End Class
