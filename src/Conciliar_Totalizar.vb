Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar


    Sub Totalizar()

        ' Exit Sub at the end of the body means it runs at most once, so seguir only decides
        ' whether it runs at all.
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Unmatched")
            Dim rng As Excel.Range = Globals.ThisWorkbook.Worksheets("Unmatched").Cells
            Dim valor As Object
            ' Each End(xlUp) gives the last non-empty row of one of columns A to I, and the nine
            ' rows are passed to formula.Max; every cell of the totals block is placed relative to
            ' this row.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            ' From row totalfilas+2, the offsets reach rows 2 to totalfilas+1; with totalfilas at
            ' 10, the sum in row 12 covers rows 2 to 11.
            ws.Cells(totalfilas + 2, 7).formula = "=SUBTOTAL(9,R[" & (-totalfilas) & "]C:R[-1]C)"
            ws.Cells(totalfilas + 2, 8).formula = "=SUBTOTAL(9,R[" & (-totalfilas) & "]C:R[-1]C)"
            ' The offsets again reach rows 2 to totalfilas+1, and C[2] from G and C[1] from H both
            ' point at column I, so only rows marked "BS" there are added.
            ws.Cells(totalfilas + 8, 7).Value = "=SUMIF(R[" & (-totalfilas - 6) & "]C[2]:R[-7]C[2],""BS"",R[" & (-totalfilas - 6) & "]C:R[-7]C)"
            ws.Cells(totalfilas + 8, 8).Value = "=SUMIF(R[" & (-totalfilas - 6) & "]C[1]:R[-7]C[1],""BS"",R[" & (-totalfilas - 6) & "]C:R[-7]C)"
            ' This row is one lower, so each offset grows by one to cover the same data rows, here
            ' for "GL".
            ws.Cells(totalfilas + 9, 7).Value = "=SUMIF(R[" & (-totalfilas - 7) & "]C[2]:R[-8]C[2],""GL"",R[" & (-totalfilas - 7) & "]C:R[-8]C)"
            ws.Cells(totalfilas + 9, 8).Value = "=SUMIF(R[" & (-totalfilas - 7) & "]C[1]:R[-8]C[1],""GL"",R[" & (-totalfilas - 7) & "]C:R[-8]C)"
            ' The sheet must be active before one of its cells can be activated for the ActiveCell
            ' writes below.
            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            ws.Cells(totalfilas + 4, 7).Activate()
            ' This adds the bank statement balance (row totalfilas+3) and the G sum, then
            ' subtracts the H sum; both sums come from row totalfilas+2.
            Globals.ThisWorkbook.Application.ActiveCell.FormulaR1C1 = "=+R[-1]C+R[-2]C-R[-2]C[1]"
            ws.Cells(totalfilas + 6, 7).Activate()
            ' The difference is the cash book balance minus the records balance in row
            ' totalfilas+5.
            Globals.ThisWorkbook.Application.ActiveCell.FormulaR1C1 = "=+R[-2]C-R[-1]C"
            ws.Cells(totalfilas + 2, 6).Value = "Sums"
            ws.Cells(totalfilas + 3, 6).Value = "Balance per Bank Statement"
            ws.Cells(totalfilas + 4, 6).Value = "Balance per Cash Book"
            ws.Cells(totalfilas + 5, 6).Value = "Balance per Records"
            ws.Cells(totalfilas + 6, 6).Value = "Difference"
            ws.Cells(totalfilas + 8, 6).Value = "Total BS"
            ws.Cells(totalfilas + 9, 6).Value = "Total GL"
            totalfilas = Globals.ThisWorkbook.Worksheets("General Ledger").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            valor = Globals.ThisWorkbook.Worksheets("General Ledger").Cells(totalfilas, 9).Value
            If valor = Nothing Or VarType(valor) = VariantType.String Then valor = 0
            ' The block above writes nothing to column I, so this lookup still returns the last
            ' data row there; the value goes into row totalfilas+5, "Balance per Records".
            totalfilas = Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            rng(totalfilas + 5, 7).Value = valor
            totalfilas = Globals.ThisWorkbook.Worksheets("Bank Statement").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            valor = Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(totalfilas, 9).Value
            If valor = Nothing Or VarType(valor) = VariantType.String Then valor = 0
            totalfilas = Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            ' The bank statement balance fills row totalfilas+3, which the formula in row
            ' totalfilas+4 reads.
            rng(totalfilas + 3, 7).Value = valor
            Exit Sub

        End While

    End Sub

End Module
