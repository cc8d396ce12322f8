' Builds two report sheets from the "Unmatched" sheet, using shared state set elsewhere (seguir,
' totalfilas, formula). It copies "Unmatched" to the end of the workbook as "Manejo" and labels
' each data row in column J as DEBIT or CREDIT. It then appends a copy of "Manejo" named "Bank
' Reconciliation Statement" and empties it.
Partial Module Reporte

    Public Sub CopiarHojaReporte()

        ' Exit Sub ends the method after one pass, so the body runs at most once, and not at all
        ' when seguir is False.
        While seguir
            Globals.ThisWorkbook.Activate()
            ' The copy goes after the last sheet, so the next line's Worksheets(Count) is the new
            ' sheet. Excel rejects a duplicate sheet name, so "Manejo" must not already exist.
            Globals.ThisWorkbook.Worksheets("Unmatched").Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Manejo"
            Globals.ThisWorkbook.Worksheets("Manejo").Activate()
            Globals.ThisWorkbook.Worksheets("Manejo").DrawingObjects.Delete()
            Globals.ThisWorkbook.Worksheets("Manejo").Range("J1").Value = "T-MOV"
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Manejo").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Manejo").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row,
            Globals.ThisWorkbook.Worksheets("Manejo").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row,
            Globals.ThisWorkbook.Worksheets("Manejo").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row,
            Globals.ThisWorkbook.Worksheets("Manejo").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row,
            Globals.ThisWorkbook.Worksheets("Manejo").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row)

            For i = 2 To totalfilas
                ' A blank G cell compares as zero, so it gets CREDIT.
                If Globals.ThisWorkbook.Worksheets("Manejo").Cells(i, 7).Value <> 0 Then
                    Globals.ThisWorkbook.Worksheets("Manejo").Cells(i, 10).Value = "DEBIT"
                Else
                    Globals.ThisWorkbook.Worksheets("Manejo").Cells(i, 10).Value = "CREDIT"
                End If
            Next
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Manejo").Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Bank Reconciliation Statement"
            ' Clear removes both values and formats, leaving an empty sheet that keeps its
            ' position and name.
            Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Cells.Clear()
            Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").DrawingObjects.Delete()

            Exit Sub
        End While
    End Sub

End Module
