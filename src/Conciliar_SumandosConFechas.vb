' Two steps on the "Matched" sheet, each run only when both seguir and parametro10 are true, with
' the While and its Exit While acting as a single guarded pass. RepetidosSumandosConFechas fills
' column O, headed REPETIDOS, with a per-row count of matching entries. OrdenarSumandosConFechas
' sorts columns A:O by seven key columns.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Partial Module Conciliar
    Sub RepetidosSumandosConFechas()
        While seguir And parametro10
            Globals.ThisWorkbook.Activate()
            Dim Matched As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            Globals.ThisWorkbook.Worksheets("Matched").Range("O1").Value = "REPETIDOS"
            ' The last data row is the largest End(xlUp) row across columns A to I, so a blank at
            ' the bottom of one column doesn't cut off rows. For example, if A ends at row 40 and
            ' D at 42, the result is 42. On an empty sheet it is 1, and the loop below doesn't
            ' run.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
            For i = 2 To totalfilas
                ' Counts rows in 2..totalfilas with the same column A value and an empty column M.
                ' For example, if rows 2, 5 and 7 hold "X" in A and only rows 2 and 7 have M
                ' empty, each of the three rows gets 2.
                Matched(i, 15).Value = formula.CountIfs(ws.Range(Matched(2, 1), Matched(totalfilas, 1)), Matched(i, 1).Value, ws.Range(Matched(2, 13), Matched(totalfilas, 13)), "")
            Next
            Exit While
        End While
    End Sub
    Sub OrdenarSumandosConFechas()
        While seguir And parametro10
            Globals.ThisWorkbook.Activate()
            Dim Matched As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            'Ordena Matched en función de la Cuenta Contable
            ws.Columns("A:O").Select()
            ' Clearing first stops keys left by an earlier sort from being kept ahead of these.
            ws.Sort.SortFields.Clear()
            ' Keys take priority in the order they are added: M, then A, D, E, H, B and C.
            ws.Sort.SortFields.Add(ws.Columns("M:M"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("A:A"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("D:D"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("E:E"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("H:H"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("B:B"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("C:C"), , XlSortOrder.xlAscending, , XlSortDataOption.xlSortNormal)
            With ws.Sort
                .SetRange(ws.Columns("A:O"))
                ' Row 1 is treated as headers, so the titles, including REPETIDOS in O1, stay in
                ' place.
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit While
        End While
    End Sub
End Module
