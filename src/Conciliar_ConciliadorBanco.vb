' Runs a bank reconciliation inside this Excel workbook by chaining check, matching and formatting
' steps into one pass controlled by the shared flag seguir. ConciliadorBanco drives it: it saves
' the workbook, runs the checks, and only if seguir is still True after Prueba does it run the
' matching and output steps in a fixed order. Each Do While ... Exit Do block runs its body at
' most once, and not at all when seguir is False.
Imports Microsoft.Office.Interop
Partial Module Conciliar
    ''' <summary>
    ''' Clears the sort fields on Matched (columns A:K) and Unmatched (columns A:I), then leaves
    ''' each sheet with A1 selected.
    ''' </summary>
    Sub QuitarOrdenarNoRegularizados()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            Dim hojaconciliada As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")

            Dim hojasinconciliar As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Unmatched")

            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            hojaconciliada.Columns("A:K").Select()
            hojaconciliada.Sort.SortFields.Clear()

            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            Globals.ThisWorkbook.Worksheets("Matched").Cells(1, 1).Select

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            hojasinconciliar.Columns("A:I").Select()
            hojasinconciliar.Sort.SortFields.Clear()

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Shows the completion message and returns the active sheet to A1; nothing happens when seguir
    ''' is False.
    ''' </summary>
    Sub Mensaje()
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            MsgBox("Finished Process.",
                       MsgBoxStyle.OkOnly, "Bank Reconciliation")
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select
            Exit Do
        Loop
    End Sub

    Sub ConciliadorBanco()
        Using frmproceso = New Proceso
            ' seguir is reset here, so a False value left by an earlier stopped run does not block
            ' this one.
            seguir = True
            Globals.ThisWorkbook.Activate()
            Do While seguir = True
                Globals.ThisWorkbook.Activate()
                Globals.ThisWorkbook.Save()
                FaltaHojas()
                FaltaEncabezados()
                Valor_Parametros()
                Parametros()
                Inicio()
                AutoFiltro()
                Globals.ThisWorkbook.Activate()
                Globals.ThisWorkbook.Save()
                Prueba()
                ' Any step up to Prueba can leave seguir False, which skips the whole processing
                ' block below.
                If seguir = True Then
                    frmproceso.Show()
                    Globals.ThisWorkbook.Application.Visible = False
                    FormatoExtracto()
                    FormatoMayor()
                    CopiarHoja()
                    Habilitar()
                    VerificarDatosDuplicados()
                    InsertarNumeros()
                    OrdenarDatos()
                    DuplicadosConTolerancia()
                    Verificar()
                    Globals.ThisWorkbook.Activate()
                    Globals.ThisWorkbook.Save()
                    ' When parametrohabilitar is True, the three summing passes are skipped and
                    ' matching continues with the tolerance and duplicate checks.
                    If parametrohabilitar = False Then
                        SumandoConReferenciasFechas()
                        SumandoConReferencias()
                        SumandoConFechas()
                    End If
                    ImportesMenoresTolerancia()
                    PorVerificarDuplicados()
                    CopiarNoConciliados()
                    OrdenarNoRegularizados()
                    Globals.ThisWorkbook.Activate()
                    Globals.ThisWorkbook.Save()
                    ' Calculation is automatic only while Totalizar and Formato run, then it is
                    ' set back to manual.
                    Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
                    Totalizar()
                    Formato()
                    Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
                    QuitarOrdenarNoRegularizados()
                    Globals.ThisWorkbook.Activate()
                    Globals.ThisWorkbook.Save()
                    ' The progress form is closed and Excel shown again before the message, so the
                    ' message appears over a visible workbook.
                    frmproceso.Hide()
                    frmproceso.Close()
                    Globals.ThisWorkbook.Application.Visible = True
                    Mensaje()
                    ' Each finished run counts towards the testing period that ButtonConciliar checks.
                    My.Settings.Ejecucion += 1
                    My.Settings.Save()
                End If
                Exit Do
            Loop
        End Using
    End Sub
End Module
