' Two steps on the Matched sheet, each run only when seguir and parametro9 are both true. The
' first writes to column O, for each row, how many rows share its column D and E values while
' having a blank column M. The second sorts columns A through O by M, then D, E, H, A, B and C.
' Each uses a Do loop that exits after one pass, so the loop acts as an If. Because the sort range
' includes column O, counts written by the first step move with their rows.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Sub RepetidosSumandosConReferencias()
        Do While seguir And parametro9
            Globals.ThisWorkbook.Activate()
            Dim matched As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim worksheet As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            Globals.ThisWorkbook.Worksheets("Matched").Range("O1").Value = "REPETIDOS"
            ' Last used row is the largest End(xlUp) row of columns A through I, so a row filled
            ' only in column G still counts; if all nine columns are empty this is 1 and the loop
            ' below does nothing.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            For i = 2 To totalfilas
                ' Counts rows 2 to totalfilas whose D and E equal this row's and whose M is empty.
                ' For example, if rows 3 and 7 both hold D=X, E=50 and a blank M, each gets 2. A
                ' third row with the same D and E but a filled M also gets 2, since its own row is
                ' not counted.
                matched(i, 15).Value = formula.CountIfs(worksheet.Range(matched(2, 4), matched(totalfilas, 4)), matched(i, 4).Value, worksheet.Range(matched(2, 5), matched(totalfilas, 5)), matched(i, 5).Value, worksheet.Range(matched(2, 13), matched(totalfilas, 13)), "")
            Next
            ' Leaves after one pass; without it the loop would repeat for as long as the flags
            ' stay true.
            Exit Do
        Loop
    End Sub
    Sub OrdenarSumandosConReferencias()
        Do While seguir And parametro9
            Globals.ThisWorkbook.Activate()
            Dim matched As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim worksheet As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            worksheet.Columns("A:O").Select()
            ' Add appends keys, so keys left by earlier sorts on this sheet would otherwise stay
            ' and rank ahead of the ones below.
            worksheet.Sort.SortFields.Clear()
            ' Keys apply in the order added: rows are grouped by M first, and D, E, H, A, B and C
            ' then break ties in that order.
            worksheet.Sort.SortFields.Add(worksheet.Columns("M:M"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            worksheet.Sort.SortFields.Add(worksheet.Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            With worksheet.Sort
                .SetRange(worksheet.Columns("A:O"))
                ' Keeps row 1, including the REPETIDOS heading in O1, in place and out of the
                ' sort.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit Do
        Loop
    End Sub
End Module
