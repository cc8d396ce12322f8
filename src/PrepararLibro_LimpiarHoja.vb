' Clears worksheet data in the workbook the add-in belongs to, driven by the shared flag seguir.
' EliminarFilasVacias and LimpiarHoja each set seguir to True and run a fixed sequence once. That
' sequence wraps FiltrosFilas around either row removal or LimpiezaHoja. LimpiezaHoja wipes the
' active sheet: everything below the header row on ordinary sheets, or the whole reconciliation
' statement sheet.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module PrepararLibro
#Region "Limpiar hoja de calculo"
    Public Sub EliminarFilasVacias()
        seguir = True
        ' Exit While makes this loop run at most once, so it only gates the sequence on seguir.
        While seguir = True
            FiltrosFilas()
            EliminarFilas()
            FiltrosFilas()
            Exit While
        End While
    End Sub
    Public Sub LimpiezaHoja()
        ' Nothing runs unless seguir is still True here; LimpiarHoja sets it before calling
        ' FiltrosFilas and then this method.
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.ActiveSheet.Activate()
            If Globals.ThisWorkbook.ActiveSheet.Name <> "Bank Reconciliation Statement" Then
                Globals.ThisWorkbook.Activate()
                Globals.ThisWorkbook.ActiveSheet.Activate()
                ' Finds the lowest filled row across columns A to H by jumping up from the sheet's
                ' last row in each column, where an empty column yields row 1. For example, if A
                ' ends at row 10 and H at row 25, the result is 25.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row,
                                          Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count()).End(Excel.XlDirection.xlUp).Row
                                          )
                ' A result of 1 means only the header row holds data, so nothing is cleared.
                If totalfilas > 1 Then
                    Globals.ThisWorkbook.ActiveSheet.Range(Globals.ThisWorkbook.ActiveSheet.Cells(2, 1), Globals.ThisWorkbook.ActiveSheet.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                End If
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                ' Moving the selection down and back up leaves A1 selected after screen updating
                ' is switched back on.
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            Else
                ' This sheet keeps no header, so row 1 is cleared along with everything else.
                Globals.ThisWorkbook.ActiveSheet.Range(Globals.ThisWorkbook.ActiveSheet.Cells(1, 1), Globals.ThisWorkbook.ActiveSheet.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            End If
            Exit While
        End While
    End Sub
    Public Sub LimpiarHoja()
        seguir = True
        While seguir = True
            FiltrosFilas()
            LimpiezaHoja()
            Exit While
        End While
    End Sub
#End Region
End Module
