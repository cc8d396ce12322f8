Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' One-to-one matching on Matched. For each rule selected among 1 to 7, in order, a ledger row
    ''' and a statement row whose STATUS is still blank form a pair when they balance and agree on the
    ''' rule's keys. With a tolerance, a second pass accepts a difference up to ValorTolerancia. The
    ''' rows are sorted by amount, so a row's partners are the rows just below it.
    ''' </summary>
    Sub Verificar()
        Do While seguir = True And parametrohabilitar = False
            Globals.ThisWorkbook.Activate()
            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            totalfilas = UltimaFila("Matched", 9)
            Dim reglas = {parametro1, parametro2, parametro3, parametro4, parametro5, parametro6, parametro7}
            Dim nombres = {"EQUAL AMOUNTS, CODE, REFERENCE AND DATE", "EQUAL AMOUNTS, CODE AND REFERENCE", "EQUAL AMOUNTS AND CODE", "EQUAL AMOUNTS AND REFERENCE", "EQUAL AMOUNTS AND DATE", "EQUAL AMOUNTS", "EQUAL AMOUNTS AND DATE, CODE OR REFERENCE"}
            Dim pasadas = If(ValorTolerancia > 0, {0, ValorTolerancia}, {0.0})

            For regla = 1 To 7
                If reglas(regla - 1) = False Then Continue For
                For Each tolerancia In pasadas
                    y = 1
                    For i = 2 To totalfilas
                        If Not IsNothing(datos(i, 13).Value) Then Continue For
                        For j = i + 1 To totalfilas
                            If formula.Round(datos(j, 10).Value - datos(i, 10).Value, 2) > tolerancia Then Exit For
                            If IsNothing(datos(j, 13).Value) And datos(i, 9).Value <> datos(j, 9).Value Then
                                If formula.Round(Math.Abs(Saldo(datos, i) - Saldo(datos, j)), 2) <= tolerancia And Coinciden(datos, regla, i, j) Then
                                    Dim color = formula.RandBetween(1, 56)
                                    For Each fila In {i, j}
                                        datos(fila, 13).Value = nombres(regla - 1) & If(tolerancia > 0, " WITH TOLERANCE ", " ") & y
                                        datos(fila, 13).Interior.ColorIndex = color
                                    Next
                                    y = y + 1
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' What a row does to the ledger: Debit - Credit for a GL row, Credit - Debit for a BS row, so a
    ''' ledger row and a statement row balance when the two are equal.
    ''' </summary>
    Private Function Saldo(datos As Excel.Range, fila As Long) As Double
        Dim importe As Double = datos(fila, 7).Value - datos(fila, 8).Value
        Return If(datos(fila, 9).Value = "GL", importe, -importe)
    End Function

    ''' <summary>
    ''' Whether two rows agree on what the rule's checkbox names: 1 code, reference and date; 2 code
    ''' and reference; 3 code; 4 reference; 5 date; 6 nothing more; 7 date, and code or reference.
    ''' A key agrees only when it is filled on both rows.
    ''' </summary>
    Private Function Coinciden(datos As Excel.Range, regla As Integer, a As Long, b As Long) As Boolean
        Dim fecha = Igual(datos(a, 1).Value, datos(b, 1).Value)
        Dim codigo = Igual(datos(a, 4).Value, datos(b, 4).Value)
        Dim referencia = Igual(datos(a, 5).Value, datos(b, 5).Value)
        Select Case regla
            Case 1 : Return codigo And referencia And fecha
            Case 2 : Return codigo And referencia
            Case 3 : Return codigo
            Case 4 : Return referencia
            Case 5 : Return fecha
            Case 7 : Return fecha And (codigo Or referencia)
        End Select
        Return True
    End Function

    Private Function Igual(a As Object, b As Object) As Boolean
        Return Trim(CStr(a)) <> "" And String.Equals(Trim(CStr(a)), Trim(CStr(b)), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The tolerance counterpart of VerificarDatosDuplicados: with option 12 and a tolerance, the
    ''' non-zero Debit and Credit cells of the rows whose amount lies within the tolerance of another
    ''' row's amount turn red. The rows are sorted by amount, so the nearest amounts are neighbours.
    ''' </summary>
    Sub DuplicadosConTolerancia()
        Do While seguir = True And parametrohabilitar = False And parametro12 = True And ValorTolerancia > 0
            Globals.ThisWorkbook.Activate()
            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            totalfilas = UltimaFila("Matched", 9)
            For i = 2 To totalfilas
                If (i > 2 AndAlso formula.Round(Math.Abs(datos(i, 10).Value - datos(i - 1, 10).Value), 2) <= ValorTolerancia) OrElse
                   (i < totalfilas AndAlso formula.Round(Math.Abs(datos(i + 1, 10).Value - datos(i, 10).Value), 2) <= ValorTolerancia) Then
                    If datos(i, 7).Value <> 0 Then datos(i, 7).Interior.ColorIndex = 3
                    If datos(i, 8).Value <> 0 Then datos(i, 8).Interior.ColorIndex = 3
                End If
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' With a tolerance, a row still without STATUS whose amount is not above it is marked, and so
    ''' stays out of Unmatched. Amounts are in column J only when InsertarNumeros ran.
    ''' </summary>
    Sub ImportesMenoresTolerancia()
        Do While seguir = True And parametrohabilitar = False And ValorTolerancia > 0
            Globals.ThisWorkbook.Activate()
            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            totalfilas = UltimaFila("Matched", 9)
            For i = 2 To totalfilas
                If IsNothing(datos(i, 13).Value) And datos(i, 10).Value <= ValorTolerancia Then
                    datos(i, 13).Value = "AMOUNT LESS THAN TOLERANCE"
                End If
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Gives Matched and Unmatched the input sheets' look, as Limpieza sets it: row 1 bold and
    ''' bordered, dates, amounts (the totals block's too) and column widths.
    ''' </summary>
    Sub Formato()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            For Each hoja As String In {"Matched", "Unmatched"}
                Dim encabezado = If(hoja = "Matched", "A1:J1", "A1:I1")
                With Globals.ThisWorkbook.Worksheets(hoja)
                    .Range(encabezado).Font.Bold = True
                    For Each borde In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlInsideVertical}
                        .Range(encabezado).Borders(borde).LineStyle = Excel.XlLineStyle.xlContinuous
                    Next
                    .Columns("A").NumberFormat = "m/d/yyyy"
                    .Columns("G:H").NumberFormat = "#,##0.00"
                    .Columns("A:A").ColumnWidth = 11
                    .Columns("B:E").ColumnWidth = 13.57
                    .Columns("F:F").ColumnWidth = 60.43
                    .Columns("G:I").ColumnWidth = 12.14
                End With
            Next
            Exit Do
        Loop
    End Sub

End Module
