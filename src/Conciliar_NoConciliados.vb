' Builds an Unmatched sheet from this workbook's Matched sheet and then reshapes both sheets.
' CopiarNoConciliados adds a copy of Matched as the last sheet, names it Unmatched, empties it and
' pastes in the rows of Matched whose column M is blank. OrdenarNoRegularizados needs that sheet:
' it sorts it and then deletes columns from both sheets, so the two routines must run in that
' order. Each routine works only while the shared flag seguir is True, and its While body always
' ends in Exit While, so it runs once at most.
Imports Excel = Microsoft.Office.Interop.Excel
Partial Module Conciliar
    Public Sub CopiarNoConciliados()

        While seguir = True
            Globals.ThisWorkbook.Activate()

            Dim Matched As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Application.Cells

            ' Finds the last used row of each of columns A through O by jumping up from the
            ' sheet's final row, and combines the fifteen results with formula.Max. The range then
            ' reaches the lowest entry in any column: if A ends at row 40 and K at row 52, rows 1
            ' to 52 are used.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("L" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("N" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("O" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Matched").Copy(After:=Globals.ThisWorkbook.Sheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Unmatched"

            Dim hojasinconciliar As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Unmatched")
            ' Clears the copied contents and formats, leaving an empty sheet for the paste.
            hojasinconciliar.Cells.Clear()

            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            ' Filters on field 13 (column M) with the criterion "=", which Excel treats as blank
            ' cells. Header row 1 stays visible, and copying a filtered range takes only the
            ' visible rows.
            Matched.Range(celdas(1, 1), celdas(totalfilas, 15)).AutoFilter(13, "=", Excel.XlAutoFilterOperator.xlAnd)
            Matched.Range(celdas(1, 1), celdas(totalfilas, 15)).Copy()

            ' Worksheet.Paste writes the clipboard at that sheet's selection, so Unmatched is
            ' activated and A1 selected first.
            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
            Globals.ThisWorkbook.Worksheets("Unmatched").Paste()

            ' The first call clears the criterion on field 13, and the call with no arguments then
            ' turns the filter off on Matched.
            Matched.Columns("A:N").AutoFilter(Field:=13)
            Matched.Columns("A:N").AutoFilter()

            Exit While

        End While

    End Sub
    Public Sub OrdenarNoRegularizados()

        While seguir = True
            Globals.ThisWorkbook.Activate()

            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Dim hojasinconciliar As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Unmatched")

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            hojasinconciliar.Columns("A:O").Select()

            hojasinconciliar.Sort.SortFields.Clear()
            ' Keys apply in the order they are added: J first, with ties broken by A, I, B, C, H,
            ' D and E, all ascending.
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("J:J"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("I:I"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hojasinconciliar.Sort.SortFields.Add(hojasinconciliar.Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            With hojasinconciliar.Sort
                .SetRange(hojasinconciliar.Columns("A:O"))
                ' With a header row, row 1 stays in place and is not sorted.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With

            ws.Columns("J:L").Delete()
            ws.Columns("K:M").Delete()
            ' This runs after the sort because J is a sort key, and it leaves Unmatched with only
            ' columns A to I.
            hojasinconciliar.Columns("J:O").Delete()

            Exit While

        End While

    End Sub
End Module
