Imports Excel = Microsoft.Office.Interop.Excel
Partial Module Conciliar

    Sub CopiarHoja()

        ' The body ends in Exit While, so it runs once when seguir is True and is skipped entirely
        ' when seguir is False.
        While (seguir)

            ' Select and Paste act on the active window, so this workbook must be the active one
            ' first.
            Globals.ThisWorkbook.Activate()

            ' The copy is placed after the last sheet, so the new sheet becomes Worksheets(Count),
            ' which the next line renames. Renaming raises an error if a sheet named "Matched"
            ' already exists.
            Globals.ThisWorkbook.Worksheets("General Ledger").Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Matched"
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            Globals.ThisWorkbook.Worksheets("Matched").Columns("I").Delete()
            Globals.ThisWorkbook.Worksheets("Matched").Range("I1").Value = "ORIGIN"
            Globals.ThisWorkbook.Worksheets("Matched").Range("J1").Value = "IMPORTES"
            Globals.ThisWorkbook.Worksheets("Matched").Range("K1").Value = "ENTERO"
            Globals.ThisWorkbook.Worksheets("Matched").Range("L1").Value = "CONTAR"
            Globals.ThisWorkbook.Worksheets("Matched").Range("M1").Value = "STATUS"

            ' Finds the last row of the copied ledger as the largest last-used row across columns
            ' A to H. Each one comes from End(xlUp), starting at the sheet's bottom row. For
            ' example, if column A ends at 120 and column H at 125, totalfilas is 125.
            totalfilas = formula.Max _
(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Matched").Range("I2") = "GL"
            Globals.ThisWorkbook.Worksheets("Matched").Range("I2").Copy()
            ' Selects I2 down to the last ledger row so that the paste fills every ledger row with
            ' "GL". Selecting works only because "Matched" was activated earlier.
            Globals.ThisWorkbook.Worksheets("Matched").Range(Globals.ThisWorkbook.Worksheets("Matched").Cells(2, 9), Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas, 9)).Select()
            Globals.ThisWorkbook.Worksheets("Matched").Paste()

            ' Gets the last row of the bank statement using the same column A to H rule.
            totalfilas = formula.Max _
(Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            ' Copies the bank data from row 2, which skips its header, across columns A to H. The
            ' clipboard holds it until the paste further down.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(2, 1), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(totalfilas, 8)).Copy()

            totalfilas = formula.Max _
(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + 1, 1).Select()
            Globals.ThisWorkbook.Worksheets("Matched").Paste()


            Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + 1, 9) = "BS"
            Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + 1, 9).Copy()
            ' filaInicio is the bank statement's last row, header included, so filaInicio - 1 is
            ' the number of bank data rows.
            filaInicio = formula.Max _
(Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
Globals.ThisWorkbook.Worksheets("Bank Statement").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            ' Covers exactly the appended rows. For example, with ledger rows ending at 125 and
            ' bank rows ending at 41, the range is I126 to I165, since 125 + 41 - 1 = 165.
            Globals.ThisWorkbook.Worksheets("Matched").Range(Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + 1, 9), Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + filaInicio - 1, 9)).Select()

            Globals.ThisWorkbook.Worksheets("Matched").Paste()

            Globals.ThisWorkbook.Worksheets("Matched").Range(Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + 1, 1), Globals.ThisWorkbook.Worksheets("Matched").Cells(totalfilas + filaInicio - 1, 9)).Interior.Color = 5296274
            Exit While

        End While

    End Sub


End Module
