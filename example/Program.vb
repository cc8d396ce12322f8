' The host's part of Excel for this customization, and no more: opens the workbook given on the
' command line in the stand-in, creates ThisWorkbook, raises its ribbon's Load and shows the ribbon
' tab's buttons, a choice of the active sheet and a way to save.
Imports Bank_Reconciliation
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Module Program

    <STAThread>
    Sub Main(args As String())
        ' With no command-line argument, args(0) throws IndexOutOfRangeException; the path is made
        ' absolute from this process's current directory.
        Dim book As New ThisWorkbook(New Excel.Application().Workbooks.Open(IO.Path.GetFullPath(args(0))))
        Dim ribbon = book.Ribbons(0)
        ' PerformLoad raises the ribbon's Load first, so the Label, Enabled and Visible values
        ' read below are the ones its handler set.
        ribbon.PerformLoad()

        Dim window As New Form With {.Text = IO.Path.GetFileName(args(0)), .Width = 900, .Height = 260}
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        Dim sheets As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
        ' Rebuilds the list and reselects the active sheet, because a ribbon handler may add,
        ' delete or activate sheets.
        Dim showSheets = Sub()
                             sheets.Items.Clear()
                             For k = 1 To book.Worksheets.Count
                                 sheets.Items.Add(book.Worksheets(k).Name)
                             Next
                             sheets.SelectedItem = book.ActiveSheet.Name
                         End Sub
        ' SelectionChangeCommitted fires only on a user choice, not when showSheets sets
        ' SelectedItem, so refreshing never re-activates a sheet.
        AddHandler sheets.SelectionChangeCommitted, Sub() book.Worksheets(CStr(sheets.SelectedItem)).Activate()

        Dim buttonFor = Function(control As RibbonButton) As Button
                            ' Enabled and Visible are copied once here, so later changes the
                            ' ribbon code makes to them do not show.
                            Dim button As New Button With {.Text = control.Label, .AutoSize = True, .Enabled = control.Enabled, .Visible = control.Visible}
                            AddHandler button.Click, Sub()
                                                         control.PerformClick()
                                                         showSheets()
                                                     End Sub
                            Return button
                        End Function
        For Each ribbonTab In ribbon.Tabs
            ' Each tab's label is put in front, so tabs A then B give the title "B - A - file".
            window.Text = ribbonTab.Label & " - " & window.Text
            For Each item In ribbonTab.Groups.SelectMany(Function(g) g.Items)
                Dim gallery = TryCast(item, RibbonGallery)
                If gallery Is Nothing Then
                    ' Any item that is not a gallery is cast to RibbonButton, and the cast throws
                    ' for any other control type.
                    bar.Controls.Add(buttonFor(CType(item, RibbonButton)))
                Else
                    Dim box As New GroupBox With {.Text = gallery.Label, .AutoSize = True, .Enabled = gallery.Enabled, .Visible = gallery.Visible}
                    Dim inside As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True}
                    inside.Controls.AddRange(gallery.Buttons.Select(buttonFor).ToArray())
                    box.Controls.Add(inside)
                    bar.Controls.Add(box)
                End If
            Next
        Next
        Dim save As New Button With {.Text = "Save", .AutoSize = True}
        AddHandler save.Click, Sub() book.Save()
        bar.Controls.AddRange({New Label With {.Text = "Active sheet:", .AutoSize = True}, sheets, save})
        window.Controls.Add(bar)
        showSheets()
        Application.Run(window)
    End Sub

End Module
