Partial Module PrepararLibro

    ''' <summary>
    ''' Clear Workbook: sets seguir, as LimpiarHoja and EliminarFilasVacias do, and runs Limpieza.
    ''' </summary>
    Public Sub LimpiarLibro()
        seguir = True
        Limpieza()
    End Sub

    ''' <summary>
    ''' The active sheet loses its AutoFilter, so that no row stays hidden.
    ''' </summary>
    Public Sub FiltrosFilas()
        If Globals.ThisWorkbook.ActiveSheet.AutoFilterMode = True Then Globals.ThisWorkbook.ActiveSheet.AutoFilterMode = False
    End Sub

    Public Sub Filtros()
        FiltrosFilas()
    End Sub

End Module
