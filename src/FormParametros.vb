' Lets the user edit a tolerance between 0 and 1 and twelve checkbox options, and keeps them in
' My.Settings. Load copies the stored settings into the controls. Each checkbox handler then
' writes its own setting as it changes, while checkboxes 1 to 7 together decide whether CheckBox12
' can be used, and CheckBox12 drives the shared flag parametrohabilitarresaltar. The tolerance box
' is filtered per keystroke and checked on Validating; on closing it is parsed into the shared
' ValorTolerancia and stored, and My.Settings.Save then persists everything.
Imports System.ComponentModel
Public Class FormParametros
    ''' <summary>
    ''' Close raises FormClosing, so the tolerance is stored and ValorTolerancia updated only after
    ''' Conciliar.Valor_Parametros has already run.
    ''' </summary>
    Private Sub ButtonCancelar_Click(sender As Object, e As EventArgs) Handles ButtonCancelar.Click
        Conciliar.Valor_Parametros()
        Me.Close()
    End Sub

    Private Sub ButtonAceptar_Click(sender As Object, e As EventArgs) Handles ButtonAceptar.Click
        Conciliar.Valor_Parametros()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Backspace is let through untouched before any other check, so the user can still delete
    ''' characters.
    ''' </summary>
    Private Sub TextBoxTolerancia_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxTolerancia.KeyPress
        If e.KeyChar = Chr(Keys.Back) Then
            e.Handled = False
        Else
            If CStr(e.KeyChar) = "." Or CStr(e.KeyChar) = "," Then
                ' NumberDecimalSeparator is a string, so (0) takes its first character; either key
                ' then types the separator that Double.TryParse expects under the current culture.
                e.KeyChar = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator()(0) 'Set Proper decimal separator
            End If
            ' After that mapping, digits and separators pass and any other character is swallowed
            ' with a warning, so letters and a minus sign cannot be typed.
            If Not Char.IsNumber(e.KeyChar) And CStr(e.KeyChar) <> "." And CStr(e.KeyChar) <> "," Then
                e.Handled = True
                MsgBox("Enter only numeric values.", vbExclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty box counts as zero. Text that is not a number, such as a lone separator, and values
    ''' outside 0 to 1 inclusive are rejected, so 0.5 passes and 1.5 does not.
    ''' </summary>
    Private Sub TextBoxTolerancia_Validating(sender As Object, e As CancelEventArgs) Handles TextBoxTolerancia.Validating
        If parametro.TextBoxTolerancia.Text = "" Then
            ValorTolerancia = 0
        ElseIf Not Double.TryParse(parametro.TextBoxTolerancia.Text, ValorTolerancia) Then 'change into number
            MsgBox("Enter only numeric values.", vbExclamation)
            e.Cancel = True
        End If
        ' This also runs after the empty-box branch, where the value 0 passes.
        If ValorTolerancia > 1 Or ValorTolerancia < 0 Then
            MsgBox("Tolerance amount must be greater than or equal to ZERO and less than or equal to ONE.", vbExclamation) 'Do validation checking value range
            e.Cancel = True 'no move cursor
        End If
    End Sub
    ''' <summary>
    ''' Checkboxes 1 to 7 share this pattern: the setting changes in memory, and CheckBox12's
    ''' enabled state first follows this box alone before CheckBox12_EnabledChanged re-derives it
    ''' from all seven.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            My.Settings.Check1 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check1 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked = True Then
            My.Settings.Check2 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check2 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            My.Settings.Check3 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check3 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked = True Then
            My.Settings.Check4 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check4 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = True Then
            My.Settings.Check5 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check5 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox6.CheckedChanged
        If CheckBox6.Checked = True Then
            My.Settings.Check6 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check6 = False
            CheckBox12.Enabled = False
        End If
    End Sub

    Private Sub CheckBox7_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox7.CheckedChanged
        If CheckBox7.Checked = True Then
            My.Settings.Check7 = True
            CheckBox12.Enabled = True
        Else
            My.Settings.Check7 = False
            CheckBox12.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Checkboxes 8 to 11 only store their setting and have no effect on CheckBox12.
    ''' </summary>
    Private Sub CheckBox8_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox8.CheckedChanged
        If CheckBox8.Checked = True Then
            My.Settings.Check8 = True
        Else
            My.Settings.Check8 = False
        End If
    End Sub
    Private Sub CheckBox9_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox9.CheckedChanged
        If CheckBox9.Checked = True Then
            My.Settings.Check9 = True
        Else
            My.Settings.Check9 = False
        End If
    End Sub
    Private Sub CheckBox10_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox10.CheckedChanged
        If CheckBox10.Checked = True Then
            My.Settings.Check10 = True
        Else
            My.Settings.Check10 = False
        End If
    End Sub
    Private Sub CheckBox11_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox11.CheckedChanged
        If CheckBox11.Checked = True Then
            My.Settings.Check11 = True
        Else
            My.Settings.Check11 = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the shared flag parametrohabilitarresaltar in step with the stored Check12 value.
    ''' </summary>
    Private Sub CheckBox12_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox12.CheckedChanged
        If CheckBox12.Checked = True Then
            My.Settings.Check12 = True
            parametrohabilitarresaltar = True
        Else
            My.Settings.Check12 = False
            parametrohabilitarresaltar = False
        End If
    End Sub
    ''' <summary>
    ''' Assigning Enabled inside this handler raises the event again only when the value differs.
    ''' For example, unchecking CheckBox3 while CheckBox5 stays checked first disables CheckBox12
    ''' and then re-enables it here. When none of 1 to 7 is checked, the flag is cleared but Check12
    ''' is kept, so the flag comes back once a source box is checked again.
    ''' </summary>
    Private Sub CheckBox12_EnabledChanged(sender As Object, e As EventArgs) Handles CheckBox12.EnabledChanged
        If CheckBox1.Checked = True Or CheckBox2.Checked = True Or CheckBox3.Checked = True Or CheckBox4.Checked = True Or CheckBox5.Checked = True Or CheckBox6.Checked = True Or CheckBox7.Checked = True Then
            CheckBox12.Enabled = True
            If CheckBox12.Checked = True Then
                My.Settings.Check12 = True
                parametrohabilitarresaltar = True
            End If
        Else
            CheckBox12.Enabled = False
            parametrohabilitarresaltar = False
        End If
    End Sub

    ''' <summary>
    ''' Text1 stores the parsed value without rounding, while ValorTolerancia is rounded. For
    ''' example, 0.456 is saved as 0.456 but used as 0.46. A box left empty or without a number
    ''' counts as zero.
    ''' </summary>
    Private Sub FormParametros_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Text1 is parsed again from the box text rather than copied from ValorTolerancia, which
        ' is why the two can differ.
        If Not Double.TryParse(parametro.TextBoxTolerancia.Text, ValorTolerancia) Then
            ValorTolerancia = 0
            parametro.TextBoxTolerancia.Text = "0.00"
            My.Settings.Text1 = Double.Parse(TextBoxTolerancia.Text)
        Else
            ValorTolerancia = formula.Round(Double.Parse(parametro.TextBoxTolerancia.Text), 2) 'change into number and two decimal places
            My.Settings.Text1 = Double.Parse(TextBoxTolerancia.Text)
        End If
        ' My.Settings.Save persists every value the checkbox handlers changed in memory while the
        ' form was open.
        My.Settings.Save()
    End Sub

    Private Sub FormParametros_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Each assignment that changes a box's state raises its CheckedChanged handler. That
        ' handler rewrites the same setting and may toggle CheckBox12.Enabled based on that single
        ' box.
        CheckBox1.Checked = My.Settings.Check1
        CheckBox2.Checked = My.Settings.Check2
        CheckBox3.Checked = My.Settings.Check3
        CheckBox4.Checked = My.Settings.Check4
        CheckBox5.Checked = My.Settings.Check5
        CheckBox6.Checked = My.Settings.Check6
        CheckBox7.Checked = My.Settings.Check7
        CheckBox8.Checked = My.Settings.Check8
        CheckBox9.Checked = My.Settings.Check9
        CheckBox10.Checked = My.Settings.Check10
        CheckBox11.Checked = My.Settings.Check11
        CheckBox12.Checked = My.Settings.Check12
        ' Recomputes the state from all seven boxes, because after the assignments above it may
        ' reflect only whichever handler ran last.
        If CheckBox1.Checked = True Or CheckBox2.Checked = True Or CheckBox3.Checked = True Or CheckBox4.Checked = True Or CheckBox5.Checked = True Or CheckBox6.Checked = True Or CheckBox7.Checked = True Then
            CheckBox12.Enabled = True
        Else
            CheckBox12.Enabled = False
            parametrohabilitarresaltar = False
        End If
        TextBoxTolerancia.Text = My.Settings.Text1.ToString
        ' CDbl reads the stored number back in the culture that wrote it and shows it with two
        ' decimals and thousands grouping, so 0.5 appears as "0.50".
        TextBoxTolerancia.Text = Format(CDbl(TextBoxTolerancia.Text), "#,##0.00")
    End Sub


End Class
