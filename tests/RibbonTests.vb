Imports Bank_Reconciliation
Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' Each test builds a new Host, but RulesForm and the saved settings are reached through the type,
''' so each test sets up the state it checks.
''' </summary>
Public Class RibbonTests

    <Fact>
    Public Sub StartShowsTheTabAndLoadsTheSavedRules()
        Dim earlier As New Host() ' the globals need a started workbook
        ' The form's box is unchecked and the settings are set before the second Host starts, so
        ' the asserts below can only pass if startup copies Check6 and Text1 from the settings
        ' into the form.
        Host.RulesForm.CheckBox6.Checked = False
        Bank_Reconciliation.My.MySettings.Default.Check6 = True
        Bank_Reconciliation.My.MySettings.Default.Text1 = 0.25
        Dim excel As New Host()

        Dim tab = excel.Ribbon.Tabs.Single()
        Assert.Equal("Bank Reconciliation", tab.Label)
        ' Only visible items are kept, in group order and then item order, so hidden controls are
        ' left out of the label comparison.
        Dim shown = tab.Groups.SelectMany(Function(g) g.Items).Where(Function(c) c.Visible).ToList()
        Assert.Equal({"Matching Rules", "Reconcile", "Prepare Worksheet", "Bank Reconciliation Statement"}, shown.Select(Function(c) c.Label))
        ' Index 2 is the third visible item, "Prepare Worksheet", which must be a gallery holding
        ' these three buttons in this order.
        Assert.Equal({"Clear Workbook", "Clear Worksheet", "Delete Empty Rows"}, CType(shown(2), RibbonGallery).Buttons.Select(Function(b) b.Label))
        Assert.True(Host.RulesForm.CheckBox6.Checked)
        Assert.Equal("0.25", Host.RulesForm.TextBoxTolerancia.Text)
    End Sub

    <Fact>
    Public Sub MatchingRulesSavesTheRuleAndTolerance()
        Dim excel As New Host()
        ' The callback works on the form it is given, turning on rule six, typing 0.5 and
        ' accepting.
        excel.Press(excel.Ribbon.ButtonParametros,
                   Sub(form)
                       Host.Control(Of CheckBox)(form, "CheckBox6").Checked = True
                       Dim box = Host.Control(Of TextBox)(form, "TextBoxTolerancia")
                       box.Clear()
                       Host.TypeInto(box, "0.5")
                       Host.Control(Of Button)(form, "ButtonAceptar").PerformClick()
                   End Sub)

        ' No recorded messages means the 0.5 tolerance passed the form's checks.
        Assert.Empty(excel.Messages)
        ' Reload rereads the stored settings, so the asserts check what was saved rather than a
        ' value held only in memory.
        Bank_Reconciliation.My.MySettings.Default.Reload()
        Assert.True(Bank_Reconciliation.My.MySettings.Default.Check6)
        Assert.Equal(0.5, Bank_Reconciliation.My.MySettings.Default.Text1)
        Assert.Equal(Tuple.Create(True, 0.5), Host.RuleSixAndTolerance())

        ' Under de-DE the box should show a comma decimal separator, and the Finally restores the
        ' culture even if Press throws.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim shown As String = Nothing
        Try
            excel.Press(excel.Ribbon.ButtonParametros,
                       Sub(form)
                           shown = Host.Control(Of TextBox)(form, "TextBoxTolerancia").Text
                           Host.Control(Of Button)(form, "ButtonAceptar").PerformClick()
                       End Sub)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' 0.5 shown with two decimals in de-DE is "0,50", and accepting that text must still leave
        ' 0.5 saved.
        Assert.Equal("0,50", shown)
        Assert.Equal(0.5, Bank_Reconciliation.My.MySettings.Default.Text1)
    End Sub

    <Fact>
    Public Sub ToleranceBoxRefusesLettersAndAmountsAboveOne()
        Dim excel As New Host()
        Dim focused As Boolean
        Dim closed As String = Nothing
        excel.Press(excel.Ribbon.ButtonParametros,
                   Sub(form)
                       Dim box = Host.Control(Of TextBox)(form, "TextBoxTolerancia")
                       box.Clear()
                       Host.TypeInto(box, "a")
                       ' Text set directly is not checked key by key; 1.5 is caught when focus
                       ' leaves the box, giving the range message and keeping focus on the box.
                       box.Text = "1.5"
                       box.Focus()
                       Host.Control(Of Button)(form, "ButtonAceptar").Focus()
                       focused = form.ActiveControl Is box
                       ' A lone dot is not a number, so leaving the box gives the numeric message
                       ' again and focus stays on the box.
                       box.Text = "."
                       box.Focus()
                       Host.Control(Of Button)(form, "ButtonAceptar").Focus()
                       focused = focused And form.ActiveControl Is box
                       form.Close() ' refused by the box, which closing counts as zero
                       closed = box.Text
                       Host.Control(Of Button)(form, "ButtonCancelar").PerformClick()
                   End Sub)

        ' The messages come from, in order, the typed letter, 1.5 being above one, the dot on
        ' losing focus, and the dot again on closing.
        Assert.Equal({"Enter only numeric values.", "Tolerance amount must be greater than or equal to ZERO and less than or equal to ONE.", "Enter only numeric values.", "Enter only numeric values."}, excel.Messages)
        Assert.True(focused)
        Assert.Equal("0.00", closed)
    End Sub

End Class
