Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub TruncarFecha()
        Do While seguir
            Globals.ThisWorkbook.Activate()
            ' The sheet must be active because Select and the sheet's Paste act on the active
            ' sheet's current selection.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()

            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            For i = 2 To totalfilas
                If i > totalfilas Then Exit For
                ' Empty cells are skipped. Date drops the time of day and keeps a date, so
                ' 1/2/2024 18:00 becomes 1/2/2024.
                If Not IsNothing(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 1).Value) Then
                    ' A value in column A that CDate cannot read as a date raises an exception and
                    ' stops the sub partway, leaving column J partly filled.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 10).Value = CDate(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 1).Value).Date
                End If
            Next

            ' Rows 2 to totalfilas of column J are pasted onto the same-sized range in column A,
            ' so each truncated date lands back on its own row.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(2, 10), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(totalfilas, 10)).Copy()
            Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(2, 1), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(totalfilas, 1)).Select()
            Globals.ThisWorkbook.Worksheets("Bank Statement").Paste()
            ' Deleting column J removes the scratch values, and any data in column K onward shifts
            ' one column left.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("J").Delete()

            Globals.ThisWorkbook.Worksheets("General Ledger").Activate()
            ' totalfilas is recomputed for the ledger, so this sheet's row range does not depend
            ' on the bank statement's.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("General Ledger").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            For i = 2 To totalfilas
                If i > totalfilas Then Exit For
                If Not IsNothing(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 1).Value) Then
                    ' The ledger gets the same truncation, and an unreadable date here also throws
                    ' and stops the sub.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 10).Value = CDate(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 1).Value).Date
                End If
            Next

            Globals.ThisWorkbook.Worksheets("General Ledger").Range(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(2, 10), Globals.ThisWorkbook.Worksheets("General Ledger").Cells(totalfilas, 10)).Copy()
            Globals.ThisWorkbook.Worksheets("General Ledger").Range(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(2, 1), Globals.ThisWorkbook.Worksheets("General Ledger").Cells(totalfilas, 1)).Select()
            Globals.ThisWorkbook.Worksheets("General Ledger").Paste()
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("J").Delete()
            ' The loop is left after one pass, so neither sheet is processed twice.
            Exit Do
        Loop
    End Sub
End Module
