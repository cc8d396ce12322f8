Imports Microsoft.Office.Interop.Excel

Partial Module PrepararLibro

    ''' <summary>
    ''' The Do loop runs its body at most once because it ends in Exit Do, so it acts as a guard: if
    ''' seguir is not True on entry, nothing is changed.
    ''' </summary>
    Sub Limpieza()
        'Limpiar rangos

        Do While seguir = True

            ' Activating ThisWorkbook first means the ActiveSheet and ActiveCell calls below refer
            ' to this workbook and not to another open workbook.
            Globals.ThisWorkbook.Activate()

            'Eliminar Matched
            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            ' Each delete loop reads the sheet count again because a delete in the previous loop
            ' lowers it, and iterating over a stale count would index past the last sheet.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Matched" Then
                    ' Exit For is needed after the delete: the remaining sheets shift down one
                    ' index, so the loop must not continue toward the old upper bound.
                    Globals.ThisWorkbook.Worksheets("Matched").Delete
                    Exit For
                End If
            Next i

            'Eliminar Unmatched
            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Unmatched" Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Delete
                    Exit For
                End If
            Next i

            'Eliminar conciliacion
            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            ' The three delete passes run in the same way, so a workbook missing any of these
            ' sheets simply skips that pass without error.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Bank Reconciliation Statement" Then
                    Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Delete
                    Exit For
                End If
            Next i

            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' This loop checks every sheet with no early exit, so both input sheets are processed
            ' in one pass whatever their tab order, and a workbook with only one of them formats
            ' just that one.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "General Ledger" Then
                    ' The sheet must be active here because the Copy and PasteSpecial below go
                    ' through ActiveSheet, so they apply to whichever sheet this line selects.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Activate

                    'CASO 1 EN EL QUE YA HEMOS HECHO A MANO LOS FILTROS Y POR TANTO SOLO HAY QUE GENERAR DATOS VALIDOS

                    Filtros()

                    Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy

                    'pegar el rango copiado
                    With Globals.ThisWorkbook.ActiveSheet.Columns("A:I")
                        .PasteSpecial(XlPasteType.xlPasteValues, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                        ' Hyperlinks are removed after the paste because a values-only paste
                        ' leaves existing hyperlinks in place.
                        .Hyperlinks.Delete
                        ' Rows and columns hidden by earlier filtering are shown again so nothing
                        ' stays invisible after the rebuild.
                        .EntireRow.Hidden = False
                        .EntireColumn.Hidden = False

                    End With

                    'DESHACER FILTROS


                    Globals.ThisWorkbook.Worksheets("General Ledger").Range(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1), Globals.ThisWorkbook.Worksheets("General Ledger").Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1").Value = "DATE"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("B1").Value = "NR."
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("C1").Value = "TYPE"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("D1").Value = "CODE"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("E1").Value = "REFERENCE"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("F1").Value = "DESCRIPTION"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("G1").Value = "DEBIT"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("H1").Value = "CREDIT"
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("I1").Value = "BALANCE"
                    ' Font size and name are set on every cell of the sheet, which also covers
                    ' data that is pasted in later.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Cells.Font.Size = 11
                    Globals.ThisWorkbook.Worksheets("General Ledger").Cells.Font.Name = "Calibri"
                    'Cabeceras a negrita
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Font.Bold = True

                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter


                    'Cabeceras con bordes
                    With Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft)
                        ' Left, top, bottom and right edges together with the inside vertical
                        ' lines put a box around each of the nine header cells, A1 through I1.
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With

                    With Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With


                    'Date   Nr. type code reference description  debit credit balance
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("A:A").ColumnWidth = 11
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("B:B").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("C:C").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("D:D").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("E:E").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("F:F").ColumnWidth = 60.43

                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("G:G").ColumnWidth = 12.14
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("H:H").ColumnWidth = 12.14
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("I:I").ColumnWidth = 12.14
                    'dar formato de dates y números
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("A").NumberFormat = "m/d/yyyy"
                    ' The General format lets B:F show numbers or text as entered, without forcing
                    ' a date or decimal pattern.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("B:F").NumberFormat = "General"
                    ' The pattern "#,##0.00" shows amounts with thousands separators and two
                    ' decimals, so a value of 1234.5 in column G appears as 1,234.50.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Columns("G:I").NumberFormat = "#,##0.00"

                    ' Selecting the sheet and then A1 leaves the cursor at the top of the rebuilt
                    ' sheet.
                    Globals.ThisWorkbook.Worksheets("General Ledger").Select()
                    Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1).Select()

                    ' Screen redrawing is switched back on before the cursor moves, so the user
                    ' sees the rebuilt sheet.
                    Globals.ThisWorkbook.Application.ScreenUpdating = True
                    ' Moving one row down and then one row up ends on A1 again, so the active cell
                    ' after these two lines is the same as after the Select above.
                    Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                    Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()

                ElseIf Globals.ThisWorkbook.Worksheets(i).Name = "Bank Statement" Then
                    ' This branch repeats the General Ledger steps for the bank sheet; the two
                    ' branches must be edited together to keep both sheets in the same layout.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Activate

                    'CASO 1 EN EL QUE YA HEMOS HECHO A MANO LOS FILTROS Y POR TANTO SOLO HAY QUE GENERAR DATOS VALIDOS

                    Filtros()

                    ' ActiveSheet is the bank sheet here because of the Activate above, so this
                    ' copy affects only that sheet's columns A:I.
                    Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy

                    'pegar el rango copiado
                    With Globals.ThisWorkbook.ActiveSheet.Columns("A:I")
                        ' Pasting values onto the copied columns removes formulas, then hyperlinks
                        ' and hidden rows or columns are cleared, the same as for the ledger.
                        .PasteSpecial(XlPasteType.xlPasteValues, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                        .Hyperlinks.Delete
                        .EntireRow.Hidden = False
                        .EntireColumn.Hidden = False

                    End With

                    'DESHACER FILTROS


                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear
                    ' After the full-grid Clear just above, the headers are written in the same
                    ' order and cells as on the ledger sheet, so both sheets share one column
                    ' layout.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1").Value = "DATE"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("B1").Value = "NR."
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("C1").Value = "TYPE"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("D1").Value = "CODE"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("E1").Value = "REFERENCE"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("F1").Value = "DESCRIPTION"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("G1").Value = "DEBIT"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("H1").Value = "CREDIT"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("I1").Value = "BALANCE"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells.Font.Size = 11
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells.Font.Name = "Calibri"
                    'Cabeceras a negrita
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Font.Bold = True

                    ' Headers are centered and bordered exactly as on the ledger, with the inside
                    ' vertical border dividing the nine header cells.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter


                    'Cabeceras con bordes
                    With Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With

                    With Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With
                    With Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A1:I1").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical)
                        .lineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End With


                    'Date   Nr. type code reference description  debit credit balance
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("A:A").ColumnWidth = 11
                    ' Widths match the ledger sheet column for column.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("B:B").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("C:C").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("D:D").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("E:E").ColumnWidth = 13.57
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("F:F").ColumnWidth = 60.43

                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("G:G").ColumnWidth = 12.14
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("H:H").ColumnWidth = 12.14
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("I:I").ColumnWidth = 12.14
                    'dar formato de dates y números
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("A").NumberFormat = "m/d/yyyy"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("B:F").NumberFormat = "General"
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("G:I").NumberFormat = "#,##0.00"

                    ' This branch uses Activate where the ledger branch uses Select; either way A1
                    ' becomes the active cell.
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Activate
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()

                    Globals.ThisWorkbook.Application.ScreenUpdating = True
                    ' The down-then-up move ends on A1, matching the ledger branch.
                    Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                    Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()


                End If

            Next i

            ' Looking up a sheet by a name that does not exist raises an error, so both input
            ' sheets must be present when these moves run. Each move puts the sheet after whatever
            ' sheet is last at that moment.
            Globals.ThisWorkbook.Worksheets("General Ledger").Move(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            ' Because the ledger moves first, the bank sheet ends up last and the ledger second to
            ' last.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Move(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            ' Leaving the loop here stops any second pass even though seguir may still be True.
            Exit Do
        Loop
    End Sub

End Module
