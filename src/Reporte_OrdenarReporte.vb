' Sorts columns A to J of the Manejo sheet by three keys after recording a last-row figure in
' totalfilas, doing anything only when seguir is True.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Reporte

    Public Sub OrdenarReporte()

        ' When seguir is not True nothing runs; otherwise Exit Sub ends the call after one pass,
        ' so the loop never repeats.
        Do While seguir = True

            Globals.ThisWorkbook.Activate()

            Globals.ThisWorkbook.Worksheets("Manejo").Activate()

            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Manejo").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Manejo").Columns("A:J").Select()
            ' Clearing first stops keys left from an earlier sort on this sheet from adding to the
            ' three below.
            Globals.ThisWorkbook.Worksheets("Manejo").Sort.SortFields.Clear()
            ' The order of Add sets priority: A first, ties broken by I, then by B.
            Globals.ThisWorkbook.Worksheets("Manejo").Sort.SortFields.Add(Key:=Globals.ThisWorkbook.Worksheets("Manejo").Columns("A:A"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Globals.ThisWorkbook.Worksheets("Manejo").Sort.SortFields.Add(Key:=Globals.ThisWorkbook.Worksheets("Manejo").Columns("I:I"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Globals.ThisWorkbook.Worksheets("Manejo").Sort.SortFields.Add(Key:=Globals.ThisWorkbook.Worksheets("Manejo").Columns("B:B"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)

            With Globals.ThisWorkbook.Worksheets("Manejo").Sort
                .SetRange(Globals.ThisWorkbook.Worksheets("Manejo").Columns("A:J"))
                ' Row 1 is treated as a header and stays at the top.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With

            Exit Sub
        Loop

    End Sub
End Module
