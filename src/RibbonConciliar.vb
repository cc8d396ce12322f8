' Ribbon handlers for an Excel workbook add-in. On load, the persisted settings are copied into
' the Parametro form's controls. Most buttons wrap a single routine (ConciliadorBanco,
' LimpiarLibro, LimpiarHoja, EliminarFilasVacias or ReporteConciliacion) between turning off
' screen updating, automatic calculation, events and alerts, and turning them back on afterwards.
' The reconciliation and report buttons also activate the workbook and switch to system separators
' before running. Exceptions are routed by type to FaltaHojas, FaltaEncabezados, SiHayError or
' SiHayErrorReporte.
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Public Class RibbonConciliar

    ''' <summary>
    ''' Copies the twelve stored check flags and the stored tolerance into Parametro, so the dialog
    ''' opens showing the persisted values rather than the designer defaults.
    ''' </summary>
    Private Sub RibbonConciliar_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        Parametro.CheckBox1.Checked = My.Settings.Check1
        Parametro.CheckBox2.Checked = My.Settings.Check2
        Parametro.CheckBox3.Checked = My.Settings.Check3
        Parametro.CheckBox4.Checked = My.Settings.Check4
        Parametro.CheckBox5.Checked = My.Settings.Check5
        Parametro.CheckBox6.Checked = My.Settings.Check6
        Parametro.CheckBox7.Checked = My.Settings.Check7
        Parametro.CheckBox8.Checked = My.Settings.Check8
        Parametro.CheckBox9.Checked = My.Settings.Check9
        Parametro.CheckBox10.Checked = My.Settings.Check10
        Parametro.CheckBox11.Checked = My.Settings.Check11
        Parametro.CheckBox12.Checked = My.Settings.Check12
        ' Text1 goes through ToString because the text box only takes a string.
        Parametro.TextBoxTolerancia.Text = My.Settings.Text1.ToString
    End Sub

    Private Sub ButtonConciliar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonConciliar.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Activate()
        ' The workbook is saved before any work starts and saved again in Finally, so the file on
        ' disk holds the result even when a Catch branch ran.
        Globals.ThisWorkbook.Save()
        ' Alerts are off so that the sheet deletions below and the saves do not stop to ask for
        ' confirmation.
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Globals.ThisWorkbook.Application.UseSystemSeparators = True
        Try
            ' For example, an Ejecucion of 0 or 1 runs ConciliadorBanco. At 2 or more, a message
            ' is shown and the Matched, Unmatched and Bank Reconciliation Statement sheets are
            ' deleted if present.
            If My.Settings.Ejecucion < 2 Then
                Call ConciliadorBanco()
            Else
                MsgBox("Finished your testing period." + Chr(13) + "Contact with us." + Chr(13) + "contact@mail.example")
                ' The count is re-read before each search because a deletion shrinks the
                ' collection. Exit For stops the index from running past the new count once the
                ' named sheet is gone.
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "Matched" Then
                        Globals.ThisWorkbook.Worksheets("Matched").Activate
                        Globals.ThisWorkbook.Worksheets("Matched").Delete
                        Exit For
                    End If
                Next
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "Unmatched" Then
                        Globals.ThisWorkbook.Worksheets("Unmatched").Activate
                        Globals.ThisWorkbook.Worksheets("Unmatched").Delete
                        Exit For
                    End If
                Next
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "Bank Reconciliation Statement" Then
                        Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Activate
                        Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Delete
                        Exit For
                    End If
                Next
                ' Leaving from inside Try still runs Finally, so the application settings are
                ' restored and the workbook is saved on this path too.
                Exit Sub
            End If
        Catch ex As TypeInitializationException
            Call FaltaHojas()
            Call FaltaEncabezados()
        Catch ex As System.AccessViolationException
            Call FaltaHojas()
            Call FaltaEncabezados()
            Call SiHayError()
            MsgBox(ex.Message)
        Catch ex As ApplicationException
            Call SiHayError()
            MsgBox(ex.Message)
        Catch ex As Exception
            Call FaltaHojas()
            Call FaltaEncabezados()
            MsgBox(ex.Message)
            Call SiHayError()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Save()
            Globals.ThisWorkbook.Application.Visible = True
        End Try
    End Sub

    Private Sub ButtonParametros_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonParametros.Click
        Try
            ' ShowDialog blocks until the form closes. Only TypeInitializationException is caught,
            ' and it goes to FaltaHojas.
            Parametro.ShowDialog()
        Catch ex As TypeInitializationException
            Call FaltaHojas()
        End Try
    End Sub

    ''' <summary>
    ''' The Finally block restores the settings whatever LimpiarLibro raises.
    ''' </summary>
    Private Sub ButtonLimpiar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonLimpiar.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            Call LimpiarLibro()
        Catch ex As System.AccessViolationException
            Call FaltaHojas()
        Catch ex As TypeInitializationException
            Call FaltaHojas()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

    Private Sub ButtonLimpiarHoja_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonLimpiarHoja.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            ' Uses the same wrapper as ButtonLimpiar_Click: the same two exception types go to
            ' FaltaHojas, and the same settings are restored in Finally.
            Call LimpiarHoja()
        Catch ex As System.AccessViolationException
            Call FaltaHojas()
        Catch ex As TypeInitializationException
            Call FaltaHojas()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

    Private Sub ButtonEliminarFilas_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonEliminarFilas.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            ' There is no Catch, so an exception from EliminarFilasVacias passes up to the ribbon
            ' once Finally has restored the settings.
            Call EliminarFilasVacias()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

    Private Sub ButtonReporte_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonReporte.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Activate()
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Globals.ThisWorkbook.Application.UseSystemSeparators = True
        Try
            Call ReporteConciliacion()
        Catch ex As TypeInitializationException
            Call SiHayErrorReporte()
        Catch ex As System.AccessViolationException
            Call SiHayErrorReporte()
        Catch ex As Exception
            ' The general clause shows the message before SiHayErrorReporte runs, whereas the two
            ' specific types go straight to SiHayErrorReporte.
            MsgBox(ex.Message)
            Call SiHayErrorReporte()
        End Try
        ' The last Catch takes every Exception, so control reaches these restore lines after any
        ' failure of ReporteConciliacion. Unlike ButtonConciliar_Click, this handler does not save
        ' the workbook.
        Globals.ThisWorkbook.Application.ScreenUpdating = True
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
        Globals.ThisWorkbook.Application.EnableEvents = True
        Globals.ThisWorkbook.Application.DisplayAlerts = True
        Globals.ThisWorkbook.Activate()
        Globals.ThisWorkbook.Application.Visible = True
    End Sub

End Class
