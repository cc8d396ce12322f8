Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Reporte

    ''' <summary>
    ''' A Manejo sheet left by an earlier report that stopped is removed, so that CopiarHojaReporte
    ''' can name its copy.
    ''' </summary>
    Sub InicioReporte()
        Do While seguir = True
            EliminarHoja("Manejo")
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Called from the Catch blocks: removes the sheets this report made.
    ''' </summary>
    Sub SiHayErrorReporte()
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        EliminarHoja("Manejo")
        EliminarHoja("Bank Reconciliation Statement")
    End Sub

    ''' <summary>
    ''' The last balance of an input sheet; an empty cell or a text such as the header counts as 0,
    ''' as in Totalizar.
    ''' </summary>
    Private Function SaldoFinal(hoja As String) As Object
        Dim valor As Object = Globals.ThisWorkbook.Worksheets(hoja).Cells(Globals.ThisWorkbook.Worksheets(hoja).Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, 9).Value
        If valor = Nothing Or VarType(valor) = VariantType.String Then valor = 0
        Return valor
    End Function

    ''' <summary>
    ''' Writes the statement from Manejo: the bank balance, the four kinds of items in Unmatched with
    ''' their subtotals, the cash book balance they give (the sum Totalizar makes), the balance per
    ''' records and the difference. Manejo is removed afterwards.
    ''' </summary>
    Sub CopiarDatosReporte()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            Dim manejo As Excel.Range = Globals.ThisWorkbook.Worksheets("Manejo").Cells
            Dim reporte As Excel.Range = Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Cells
            Dim secciones = {"Add: Deposits in Transit", "Less: Outstanding Checks", "Add: Bank Debits not in Books", "Less: Bank Credits not in Books"}
            Dim origenes = {"GL", "GL", "BS", "BS"}
            Dim movimientos = {"DEBIT", "CREDIT", "DEBIT", "CREDIT"}
            Dim subtotales(3) As Double
            Dim banco = SaldoFinal("Bank Statement")
            totalfilas = UltimaFila("Manejo", 10)

            reporte(1, 1).Value = "Bank Reconciliation Statement"
            reporte(3, 1).Value = "Balance per Bank Statement"
            reporte(3, 4).Value = banco
            Dim fila As Long = 5
            For seccion = 0 To 3
                reporte(fila, 1).Value = secciones(seccion)
                reporte(fila, 1).Font.Bold = True
                fila += 1
                For i = 2 To totalfilas
                    If manejo(i, 9).Value = origenes(seccion) And manejo(i, 10).Value = movimientos(seccion) Then
                        reporte(fila, 1).Value = manejo(i, 1).Value
                        reporte(fila, 2).Value = manejo(i, 2).Value
                        reporte(fila, 3).Value = manejo(i, 6).Value
                        reporte(fila, 4).Value = If(movimientos(seccion) = "DEBIT", manejo(i, 7).Value, manejo(i, 8).Value)
                        subtotales(seccion) += reporte(fila, 4).Value
                        fila += 1
                    End If
                Next
                reporte(fila, 3).Value = "Subtotal"
                reporte(fila, 4).Value = subtotales(seccion)
                fila += 2
            Next
            reporte(fila, 1).Value = "Balance per Cash Book"
            reporte(fila, 4).Value = banco + subtotales(0) - subtotales(1) + subtotales(2) - subtotales(3)
            reporte(fila + 1, 1).Value = "Balance per Records"
            reporte(fila + 1, 4).Value = SaldoFinal("General Ledger")
            reporte(fila + 2, 1).Value = "Difference"
            reporte(fila + 2, 4).Value = reporte(fila, 4).Value - reporte(fila + 1, 4).Value

            For Each titulo In {1, 3, fila, fila + 1, fila + 2}
                reporte(titulo, 1).Font.Bold = True
            Next
            With Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement")
                .Columns("A").NumberFormat = "m/d/yyyy"
                .Columns("D").NumberFormat = "#,##0.00"
                .Columns("A:B").ColumnWidth = 13.57
                .Columns("C:C").ColumnWidth = 60.43
                .Columns("D:D").ColumnWidth = 12.14
            End With

            Globals.ThisWorkbook.Application.DisplayAlerts = False
            EliminarHoja("Manejo")
            Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Activate()
            Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Cells(1, 1).Select()
            Exit Do
        Loop
    End Sub

End Module
