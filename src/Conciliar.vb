' Copies the parametro form's eleven checkbox states and the parametrohabilitarresaltar value into
' the module flags parametro1 through parametro12, and sets ValorTolerancia from the tolerance
' text box.
Partial Module Conciliar
    Public Sub Valor_Parametros()
        parametro1 = parametro.CheckBox1.Checked
        parametro2 = parametro.CheckBox2.Checked
        parametro3 = parametro.CheckBox3.Checked
        parametro4 = parametro.CheckBox4.Checked
        parametro5 = parametro.CheckBox5.Checked
        parametro6 = parametro.CheckBox6.Checked
        parametro7 = parametro.CheckBox7.Checked
        parametro8 = parametro.CheckBox8.Checked
        parametro9 = parametro.CheckBox9.Checked
        parametro10 = parametro.CheckBox10.Checked
        parametro11 = parametro.CheckBox11.Checked
        ' Unlike the first eleven flags, this one is not read from a checkbox on the form.
        parametro12 = parametrohabilitarresaltar

        ' An empty box means zero tolerance. Non-empty text that is not a number makes
        ' Double.Parse throw before ValorTolerancia is assigned.
        If parametro.TextBoxTolerancia.Text = "" Then
            ValorTolerancia = 0
        Else
            ' For example, "0.456" is parsed and then passed to formula.Round with 2.
            ValorTolerancia = formula.Round(Double.Parse(parametro.TextBoxTolerancia.Text), 2)
        End If

    End Sub

End Module
