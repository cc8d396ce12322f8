' Counts and orders rows on the "Matched" worksheet. RepetidosSumandosConReferenciasFechas puts
' REPETIDOS in O1. For each row, it writes to column O how many rows share that row's values in
' columns D, E and A and have a blank column M. OrdenarSumandosConReferenciasFechas sorts columns
' A to O together, so those counts move with their rows. Both routines do their work only when the
' shared flags seguir and parametro8 are both True.
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Sub RepetidosSumandosConReferenciasFechas()
        ' The While acts as a guard. The Exit Sub at the end means the body runs at most once, and
        ' not at all when either flag is False.
        While seguir And parametro8
            Globals.ThisWorkbook.Activate()
            With Globals.ThisWorkbook.Worksheets("Matched").Cells
                Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                Globals.ThisWorkbook.Worksheets("Matched").Range("O1").Value = "REPETIDOS"
                ' The last row is the highest row found by End(xlUp) from the bottom of each of
                ' columns A to I, so the longest of those columns sets where the loop stops.
                totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
                For i = 2 To totalfilas
                    ' Every criteria range runs from row 2 to totalfilas, and the "" criterion
                    ' keeps only rows whose M cell is blank. For example, if rows 3, 7 and 9 share
                    ' D, E and A and only row 9 has a value in M, rows 3, 7 and 9 each get 2.
                    .Item(i, 15).Value = formula.CountIfs(ws.Range(.Item(2, 4), .Item(totalfilas, 4)), .Item(i, 4).Value, ws.Range(.Item(2, 5), .Item(totalfilas, 5)), .Item(i, 5).Value, ws.Range(.Item(2, 1), .Item(totalfilas, 1)), .Item(i, 1).Value, ws.Range(.Item(2, 13), .Item(totalfilas, 13)), "")
                Next
            End With
            Exit Sub
        End While
    End Sub
    Sub OrdenarSumandosConReferenciasFechas()
        While seguir And parametro8
            Globals.ThisWorkbook.Activate()
            With Globals.ThisWorkbook.Worksheets("Matched").Cells
                Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                ws.Columns("A:O").Select()
                ' Clearing first drops any sort keys left from an earlier sort on this sheet. The
                ' keys then apply in the order they are added: M, then D, E, A, H, B and C, all
                ' ascending.
                ws.Sort.SortFields.Clear()
                ws.Sort.SortFields.Add(ws.Columns("M:M"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal) 'FECHA
                ws.Sort.SortFields.Add(ws.Columns("D:D"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                ws.Sort.SortFields.Add(ws.Columns("E:E"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                ws.Sort.SortFields.Add(ws.Columns("A:A"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                ws.Sort.SortFields.Add(ws.Columns("H:H"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                ws.Sort.SortFields.Add(ws.Columns("B:B"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                ws.Sort.SortFields.Add(ws.Columns("C:C"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
                With ws.Sort
                    .SetRange(ws.Columns("A:O"))
                    ' Row 1 is taken as a header and stays in place. Because the sort covers whole
                    ' columns A to O, each row's column O count stays with its data.
                    .Header = XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = XlSortOrientation.xlSortColumns
                    .SortMethod = XlSortMethod.xlPinYin
                    .Apply()
                End With
            End With
            Exit Sub
        End While
    End Sub
End Module
