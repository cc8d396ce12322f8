''' <summary>
''' Runs the reconciliation report steps once, in this fixed order, starting and ending on this
''' workbook.
''' </summary>
Module Reporte
    Public Sub ReporteConciliacion()
        seguir = True
        Globals.ThisWorkbook.Activate()
        While seguir = True
            InicioReporte()
            PruebaReporte()
            CopiarHojaReporte()
            OrdenarReporte()
            CopiarDatosReporte()
            Globals.ThisWorkbook.Activate()
            ' Leaves after a single pass, whatever value seguir holds.
            Exit While
        End While
    End Sub

End Module
