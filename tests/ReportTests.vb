''' <summary>
''' Checks the statement button, which lists the items a reconcile left unmatched in a Bank
''' Reconciliation Statement sheet. One test reads the sections and totals written for the sample.
''' The other shows that the button refuses without Matched, or when the statement already exists,
''' and leaves the sheets as they were.
''' </summary>
Public Class ReportTests

    <Fact>
    Public Sub StatementListsTheUnmatchedItems()
        Dim excel As New Host()
        Host.Rules(0, 6)
        excel.Reconcile()
        For c = 1 To 9 ' a repeated header line below the unmatched rows
            excel.Sheet("Unmatched").Cells(5, c).Value = excel.Sheet("Unmatched").Cells(1, c).Value
        Next
        excel.Press(excel.Ribbon.ButtonReporte)

        ' The copied header line in row 5 raises no message and adds no entry to any section.
        Assert.Empty(excel.Messages)
        Assert.Equal({"General Ledger", "Bank Statement", "Matched", "Unmatched", "Bank Reconciliation Statement"}, excel.Names())
        Dim rows = excel.Rows("Bank Reconciliation Statement", 4).Select(Function(r) String.Join("|", r)).ToList()
        ' Ledger debits left unmatched become deposits in transit and ledger credits become
        ' outstanding checks; bank debits and credits fill the last two sections, and an empty
        ' section still gets a subtotal of 0.
        Assert.Equal({"Add: Deposits in Transit|||", "1/30/2024||Deposit|120", "||Subtotal|120"}, rows.Skip(rows.IndexOf("Add: Deposits in Transit|||")).Take(3))
        Assert.Equal({"Less: Outstanding Checks|||", "1/9/2024|102|Check 102|75", "||Subtotal|75"}, rows.Skip(rows.IndexOf("Less: Outstanding Checks|||")).Take(3))
        Assert.Equal({"Add: Bank Debits not in Books|||", "1/31/2024||Bank fee|15", "||Subtotal|15"}, rows.Skip(rows.IndexOf("Add: Bank Debits not in Books|||")).Take(3))
        Assert.Equal({"Less: Bank Credits not in Books|||", "||Subtotal|0"}, rows.Skip(rows.IndexOf("Less: Bank Credits not in Books|||")).Take(2))
        Assert.Equal("285", excel.Statement("Balance per Bank Statement"))
        Assert.Equal("345", excel.Statement("Balance per Cash Book"))
        Assert.Equal("345", excel.Statement("Balance per Records"))
        Assert.Equal("0", excel.Statement("Difference"))
    End Sub

    <Fact>
    Public Sub StatementIsRefusedWithoutMatchedOrWhenItExists()
        Dim excel As New Host()
        excel.Press(excel.Ribbon.ButtonReporte)
        Assert.Equal({"There is not Matched Sheet to do Bank Reconciliation Statement."}, excel.Messages)
        Assert.Equal({"General Ledger", "Bank Statement"}, excel.Names())

        Host.Rules(0, 6)
        excel.Reconcile()
        excel.Press(excel.Ribbon.ButtonReporte)
        Dim before = excel.Rows("Bank Reconciliation Statement", 4).Select(Function(r) String.Join("|", r)).ToList()
        excel.Press(excel.Ribbon.ButtonReporte)
        ' The second press refuses and leaves the existing statement row for row as it was, with
        ' the sheet count still five.
        Assert.Equal({"Delete Bank Reconciliation Statement Sheet." & vbCrLf & "If you want to keep this data, change the name of the sheet."}, excel.Messages)
        Assert.Equal(before, excel.Rows("Bank Reconciliation Statement", 4).Select(Function(r) String.Join("|", r)))
        Assert.Equal(5, excel.Names().Length)
    End Sub

End Class
