Imports System.IO
Imports System.Reflection
Imports Bank_Reconciliation
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does what Excel does for the customization: opens a copy of the sample workbook, creates
''' ThisWorkbook and its ribbon, presses buttons, and answers the message boxes they show.
''' </summary>
Friend Class Host
    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
    Public ReadOnly Book As ThisWorkbook
    Public ReadOnly Ribbon As RibbonConciliar
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xlsx"), Path)
        Book = New ThisWorkbook(New Excel.Application().Workbooks.Open(Path))
        Ribbon = CType(Book.Ribbons(0), RibbonConciliar)
        Ribbon.PerformLoad()
    End Sub

    Public Function Sheet(name As String) As Object
        Return Book.Worksheets(name)
    End Function
    Public Function Names() As String()
        Return Enumerable.Range(1, Book.Worksheets.Count).Select(Function(k) CStr(Book.Worksheets(k).Name)).ToArray()
    End Function

    Public Sub Press(button As RibbonButton, Optional onDialog As Action(Of Form) = Nothing)
        Run(AddressOf button.PerformClick, onDialog)
    End Sub

    ''' <summary>Runs an action; a timer ticking inside the dialogs' loops notes and closes each message
    ''' box, and hands any other dialog to onDialog once.</summary>
    Public Sub Run(action As Action, Optional onDialog As Action(Of Form) = Nothing)
        Messages.Clear()
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name = "MessageBoxForm" Then
                        Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.Close()
                    ElseIf f.Modal AndAlso onDialog IsNot Nothing AndAlso handled.Add(f) Then
                        ' Run from the dialog's own loop, where this timer can close the boxes it shows.
                        f.BeginInvoke(Sub() onDialog(f))
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    Public Shared Function Control(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>The Matching Rules form, reached only after a start has made ThisWorkbook.</summary>
    Public Shared ReadOnly Property RulesForm As FormParametros
        Get
            Return Variables.parametro
        End Get
    End Property
    Public Shared Function RuleSixAndTolerance() As Tuple(Of Boolean, Double)
        Return Tuple.Create(Variables.parametro6, Variables.ValorTolerancia)
    End Function

    ''' <summary>Sets the matching rules as the Matching Rules dialog keeps them.</summary>
    Public Shared Sub Rules(tolerance As Double, ParamArray rules() As Integer)
        Dim boxes = {Variables.parametro.CheckBox1, Variables.parametro.CheckBox2, Variables.parametro.CheckBox3, Variables.parametro.CheckBox4, Variables.parametro.CheckBox5, Variables.parametro.CheckBox6, Variables.parametro.CheckBox7, Variables.parametro.CheckBox8, Variables.parametro.CheckBox9, Variables.parametro.CheckBox10, Variables.parametro.CheckBox11, Variables.parametro.CheckBox12}
        For k = 0 To boxes.Length - 1
            boxes(k).Checked = rules.Contains(k + 1)
        Next
        Variables.parametro.TextBoxTolerancia.Text = tolerance.ToString()
    End Sub

    ''' <summary>Runs Reconcile's routine, the one behind the button's trial check.</summary>
    Public Sub Reconcile()
        Run(AddressOf Conciliar.ConciliadorBanco)
    End Sub

    ''' <summary>The rows of a sheet from row 2, as the text of columns A to lastColumn, blanks as "".</summary>
    Public Function Rows(name As String, lastColumn As Integer) As List(Of String())
        Dim ws = Sheet(name)
        Dim last = Enumerable.Range(1, lastColumn).Max(Function(c) CInt(ws.Cells(ws.Rows.Count, c).End(Excel.XlDirection.xlUp).Row))
        Return Enumerable.Range(2, Math.Max(0, last - 1)).Select(Function(r) Enumerable.Range(1, lastColumn).Select(Function(c) Text(ws.Cells(r, c).Value)).ToArray()).ToList()
    End Function
    '''<summary>The amount in column D beside a caption in column A or C of the statement.</summary>
    Public Function Statement(caption As String) As String
        Return Rows("Bank Reconciliation Statement", 4).First(Function(r) r(0) = caption OrElse r(2) = caption)(3)
    End Function

    '''<summary>Types into a text box key by key, as its KeyPress handler lets through.</summary>
    Public Shared Sub TypeInto(box As TextBox, keys As String)
        For Each key In keys
            Dim e As New KeyPressEventArgs(key)
            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
            If Not e.Handled Then box.AppendText(e.KeyChar)
        Next
    End Sub

    Public Shared Function Text(v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
        Return If(CStr(v), "")
    End Function
End Class
