Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' True when the workbook holds a sheet of that name.
    ''' </summary>
    Function ExisteHoja(nombre As String) As Boolean
        For hoja = 1 To Globals.ThisWorkbook.Worksheets.Count
            If Globals.ThisWorkbook.Worksheets(hoja).Name = nombre Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Deletes the sheet of that name when there is one. DisplayAlerts is off while the buttons run,
    ''' so Excel does not ask for confirmation.
    ''' </summary>
    Sub EliminarHoja(nombre As String)
        If ExisteHoja(nombre) Then Globals.ThisWorkbook.Worksheets(nombre).Delete()
    End Sub

    ''' <summary>
    ''' The last filled row over the first columns of a sheet: the largest row that End(xlUp) reaches
    ''' from the sheet's last row, 1 on an empty sheet.
    ''' </summary>
    Function UltimaFila(hoja As String, columnas As Integer) As Long
        Dim ultima As Long = 1
        For columna = 1 To columnas
            ultima = formula.Max(ultima, Globals.ThisWorkbook.Worksheets(hoja).Cells(Globals.ThisWorkbook.Application.Rows.Count, columna).End(Excel.XlDirection.xlUp).Row)
        Next
        Return ultima
    End Function

    ''' <summary>
    ''' Adds each input sheet the workbook lacks. It does not look at seguir, because the handlers'
    ''' Catch blocks call it whatever state the run left.
    ''' </summary>
    Sub FaltaHojas()
        Globals.ThisWorkbook.Activate()
        For Each hoja As String In {"General Ledger", "Bank Statement"}
            If Not ExisteHoja(hoja) Then
                Globals.ThisWorkbook.Worksheets.Add(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count)).Name = hoja
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the missing headings of row 1, A to I, on both input sheets, as Limpieza writes them.
    ''' </summary>
    Sub FaltaEncabezados()
        Dim encabezados = {"DATE", "NR.", "TYPE", "CODE", "REFERENCE", "DESCRIPTION", "DEBIT", "CREDIT", "BALANCE"}
        For Each hoja As String In {"General Ledger", "Bank Statement"}
            For columna = 1 To 9
                If CStr(Globals.ThisWorkbook.Worksheets(hoja).Cells(1, columna).Value) = "" Then
                    Globals.ThisWorkbook.Worksheets(hoja).Cells(1, columna).Value = encabezados(columna - 1)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A Matched or Unmatched sheet left by an earlier run stops this one, since CopiarHoja and
    ''' CopiarNoConciliados could not name their copies.
    ''' </summary>
    Sub Inicio()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            For Each hoja As String In {"Matched", "Unmatched"}
                If ExisteHoja(hoja) Then
                    MsgBox("Delete " & hoja & " Sheet." & vbCrLf & "If you want to keep this data, change the name of the sheet.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                    Globals.ThisWorkbook.Worksheets(hoja).Activate()
                    Globals.ThisWorkbook.Worksheets(hoja).Cells(1, 1).Select()
                    seguir = False
                    Exit Sub
                End If
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Removes any AutoFilter from both input sheets, so that no filtered-out row is left out of the
    ''' copy.
    ''' </summary>
    Sub AutoFiltro()
        Do While seguir = True
            For Each hoja As String In {"General Ledger", "Bank Statement"}
                If Globals.ThisWorkbook.Worksheets(hoja).AutoFilterMode = True Then Globals.ThisWorkbook.Worksheets(hoja).AutoFilterMode = False
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Checks both input sheets before anything changes. A failed check names the sheet, leaves it
    ''' active at A1 and sets seguir to False, as PruebaReporte does.
    ''' </summary>
    Sub Prueba()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            For Each hoja As String In {"General Ledger", "Bank Statement"}
                Dim mensaje As String = ""
                Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets(hoja).Cells
                If formula.CountA(Globals.ThisWorkbook.Worksheets(hoja).Range(datos(2, 1), datos(Globals.ThisWorkbook.Application.Rows.Count, 9))) = 0 Then
                    mensaje = "No data in " & hoja & " Sheet."
                ElseIf formula.CountA(Globals.ThisWorkbook.Worksheets(hoja).Range(datos(1, 10), datos(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count))) > 0 Then
                    mensaje = "Data out of range in " & hoja & " Sheet."
                Else
                    totalfilas = UltimaFila(hoja, 9)
                    ' x counts Debit and Credit cells that are neither blank nor numbers, y filled DATE
                    ' cells that are not dates.
                    x = 0
                    y = 0
                    For i = 2 To totalfilas
                        If Not IsNothing(datos(i, 7).Value) And Not IsNumeric(datos(i, 7).Value) Then x += 1
                        If Not IsNothing(datos(i, 8).Value) And Not IsNumeric(datos(i, 8).Value) Then x += 1
                        If Not IsNothing(datos(i, 1).Value) And Not IsDate(datos(i, 1).Value) Then y += 1
                    Next
                    If x > 0 Then
                        mensaje = x & " cell(s) in Debit or Credit Column with no numeric data in " & hoja & " Sheet."
                    ElseIf y > 0 Then
                        mensaje = y & " cell(s) with no date(s) in " & hoja & " Sheet."
                    End If
                End If
                If mensaje <> "" Then
                    MsgBox(mensaje, MsgBoxStyle.Critical, "Bank Reconciliation")
                    Globals.ThisWorkbook.Worksheets(hoja).Activate()
                    Globals.ThisWorkbook.Worksheets(hoja).Cells(1, 1).Select()
                    seguir = False
                    Exit Sub
                End If
            Next
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Prepares Bank Statement for matching. The time of day is cut off both sheets' dates first.
    ''' </summary>
    Sub FormatoExtracto()
        TruncarFecha()
        FormatoHoja("Bank Statement")
    End Sub

    Sub FormatoMayor()
        FormatoHoja("General Ledger")
    End Sub

    ''' <summary>
    ''' With rule 11, EliminarFilas deletes the rows of the sheet whose Debit and Credit are both zero
    ''' or blank; then dates and amounts get Limpieza's formats.
    ''' </summary>
    Private Sub FormatoHoja(hoja As String)
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets(hoja).Activate()
            If parametro11 = True Then EliminarFilas()
            Globals.ThisWorkbook.Worksheets(hoja).Columns("A").NumberFormat = "m/d/yyyy"
            Globals.ThisWorkbook.Worksheets(hoja).Columns("G:I").NumberFormat = "#,##0.00"
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Called from the Catch blocks: removes the sheets this run made and shows Excel again.
    ''' </summary>
    Sub SiHayError()
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        EliminarHoja("Matched")
        EliminarHoja("Unmatched")
        Globals.ThisWorkbook.Application.Visible = True
    End Sub

End Module
