' Cleans the data block of whichever worksheet is active, choosing the steps by the sheet's name.
' For the ledger, bank statement, matched, unmatched and any other sheet, it unhides rows and
' columns and strips hyperlinks. It then walks the rows from the bottom up to row 2, deleting each
' row whose columns G and H are both blank or zero, and afterwards writes 0 into blank G cells and
' then blank H cells. A sheet named "Bank Reconciliation Statement" only gets selected at A1.
' Before every pass, the row bound in totalfilas is recounted from the sheet, so each pass sees
' the rows left by the one before it.
Imports Microsoft.Office.Interop.Excel

Partial Module PrepararLibro

    ''' <summary>
    ''' Everything here acts on Globals.ThisWorkbook.ActiveSheet, and the routine never switches
    ''' sheets. The caller must therefore activate the sheet to be cleaned before calling, and a
    ''' sheet that is not active is never touched.
    ''' </summary>
    Public Sub EliminarFilas()
        ' seguir gates the whole routine: when it is False on entry, the body never runs and the
        ' sheet is left exactly as it was.
        While seguir
            ' The ledger and bank statement sheets share one branch. Its bound is taken over
            ' columns A to I, and no rows are held back at the bottom, unlike the Unmatched
            ' branch.
            If (Globals.ThisWorkbook.ActiveSheet.Name = "General Ledger" Or Globals.ThisWorkbook.ActiveSheet.Name = "Bank Statement") Then
                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy()
                With Globals.ThisWorkbook.ActiveSheet.Columns("A:I")
                    .Hyperlinks.Delete()
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                ' Setting CutCopyMode to False ends the copy state started above before rows start
                ' shifting.
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False
                ' Range(column & Rows.Count).End(xlUp) starts at the sheet's last row and moves up
                ' to the last non-empty cell, giving the last used row of that column. A fully
                ' empty column gives 1. The nine per-column rows are passed to formula.Max, and
                ' its result becomes the row the deletion loop starts from. With no data below row
                ' 1, the result is 1 and the If below skips the pass.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                'Data Check second
                If totalfilas > 1 Then
                    ' Rows are visited from the bound down to 2, so the header row 1 is never
                    ' deleted or filled. Going upward keeps the indices valid: deleting row i
                    ' moves every row below it up by one, but those rows are already checked. For
                    ' example, with bound 10 and row 7 deleted, old rows 8 to 10 become 7 to 9,
                    ' and the next check is row 6, which has not been visited yet.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Column 7 is G and column 8 is H. Together, the four tests delete a row
                        ' when G and H are each either empty or zero, in any of the four
                        ' combinations. Only rows matching one of these pairs are removed.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            ' seleccion only holds the G cell as a handle to its row. The row
                            ' itself is what gets removed.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' EntireRow.Delete removes the whole sheet row, not just G and H, and
                            ' pulls every row beneath it up by one.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            ' Both G and H hold zero.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Same whole-row delete as above, so the rows beneath shift up again.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            ' G is empty and H is zero. The opposite pairing is tested in the next
                            ' ElseIf.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            ' G is zero and H is empty, which completes the four blank-or-zero
                            ' pairings.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' After this delete, the loop continues with row i - 1, which still
                            ' holds the row it held before.
                            seleccion.EntireRow.Delete()
                        End If
                    Next i
                End If
                'End of loop
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                'Data check 3
                If totalfilas > 1 Then
                    ' The bound was recounted just above because the deletions shortened the
                    ' sheet. This pass only writes values and deletes nothing, so row numbers stay
                    ' fixed while it runs.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' After the deletion pass, a row that still has an empty G must hold
                        ' something other than blank or zero in H. For example, G empty and H 250
                        ' becomes G 0 and H 250.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            ' Writing 0 into G does not change the bound, because the row already
                            ' lies inside it.
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next i
                End If
                'End of loop
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                'Data check 4
                If totalfilas > 1 Then
                    ' The bound is counted again after the G fill. This pass puts 0 into empty H
                    ' cells, so every row from 2 to the bound ends with a value in both G and H.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' For example, G 120 and H empty becomes G 120 and H 0.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next i
                End If
                'End of loop
                Globals.ThisWorkbook.ActiveSheet.Select()
                ' Once the edits are done, the sheet is activated and A1 is selected, leaving the
                ' view at the top of the data.
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                ' Screen updating is switched on after all changes to this sheet, and it stays on
                ' when the routine returns.
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                ' The selection steps down to A2 and then back up, so the routine finishes with A1
                ' selected.
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "Bank Reconciliation Statement" Then
                ' The reconciliation sheet is only selected, together with its cell A1. No rows
                ' are unhidden, deleted or filled on it, and screen updating is not changed in
                ' this branch.
                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "Matched" Then
                ' Matched uses the wider block A to K for unhiding, hyperlink removal and the
                ' bound. The deletion and fill tests still look only at G and H.
                Globals.ThisWorkbook.ActiveSheet.Select()
                ' This copy of A to K is cancelled by the CutCopyMode line below, just as in the
                ' ledger branch.
                Globals.ThisWorkbook.ActiveSheet.Columns("A:K").Copy()
                With Globals.ThisWorkbook.ActiveSheet.Columns("A:K")
                    .Hyperlinks.Delete()
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                ' This line runs before the bound is counted, so no copy state remains while rows
                ' are removed.
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False
                'NOTE
                'This program iterates from last row to first row
                'You need to assign the active row range as integer
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)


                'Data Check 1
                If totalfilas > 1 Then
                    ' The deletion rule is the same as in the ledger branch. Because columns J and
                    ' K feed the bound, rows whose only content sits in J or K are still inside
                    ' the scan.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Blank-or-zero G and H in any of the four pairings deletes the row, and
                        ' the rows beneath move up.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' The whole row goes, including any values in J and K.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero in both G and H also removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Empty G with zero H removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero G with empty H removes the row, which completes the four cases.
                            seleccion.EntireRow.Delete()
                        End If
                    Next i
                End If
                'End of Loop
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                'Data Check 2
                If totalfilas > 1 Then
                    ' The bound comes from a fresh count after the deletions.
                    For i = totalfilas To 2 Step -1
                        ' The bound was recounted over A to K after the deletions, so the fill
                        ' covers only rows that still exist.
                        If i > totalfilas Then Exit For
                        ' A row reaching this test with an empty G must have a non-blank, non-zero
                        ' H. For example, G empty and H 75 becomes G 0 and H 75.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next i
                End If
                'End of Loop
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                'Data Check 3
                If totalfilas > 1 Then
                    ' Matched has no totals block below its rows, so H is filled down to the last
                    ' used row, as G was.
                    For i = totalfilas To 2 Step -1
                        ' This pass works from a fresh A to K count taken after the G fill.
                        If i > totalfilas Then Exit For
                        ' An empty H here pairs with a G that is neither blank nor zero. For
                        ' example, G 40 and H empty becomes G 40 and H 0.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next i
                End If
                'End of Loop
                Globals.ThisWorkbook.ActiveSheet.Select()
                ' The same closing sequence as the ledger branch: activate the sheet, then select
                ' A1.
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                ' Screen updating is turned on once the Matched edits are complete.
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                ' The selection moves down one row and back, ending on A1.
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "Unmatched" Then
                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy()
                With Globals.ThisWorkbook.ActiveSheet.Columns("A:I")
                    .Hyperlinks.Delete()
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False
                ' For example, if formula.Max yields 60, totalfilas is 51, and rows 52 to 60 are
                ' left untouched. When that result is 10 or less, totalfilas is 1 or below, and
                ' the If below skips the pass.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9

                'Data Check first
                If totalfilas > 1 Then
                    ' Deletions only happen above the held-back rows, so those nine rows move up
                    ' together. For example, after 3 deletions, rows 52 to 60 become 49 to 57. The
                    ' recount below then gives 57 minus 9, which is 48, so the same nine rows stay
                    ' excluded from the fill passes.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' The same four blank-or-zero pairings for G and H decide deletion, but
                        ' only between row 2 and the reduced bound.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Each delete moves the excluded bottom block up by one row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero in both G and H removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Empty G with zero H removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero G with empty H removes the row.
                            seleccion.EntireRow.Delete()
                        End If
                    Next i
                End If
                'End of loop
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9

                'Data check 2
                If totalfilas > 1 Then
                    ' The fresh bound again excludes the bottom nine rows, so blank G cells in
                    ' that block stay blank.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            ' Zero goes only into rows between 2 and the reduced bound.
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next i
                End If
                ' The count is repeated with the same minus 9 before the H pass. Since the G fill
                ' deletes nothing, this gives the same value as before.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9

                'Data check 3
                If totalfilas > 1 Then
                    ' Empty H cells become 0 only above the nine held-back rows.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            ' For example, G 300 and H empty becomes G 300 and H 0.
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next i
                End If
                'end of loop!
                Globals.ThisWorkbook.ActiveSheet.Select()
                ' The Unmatched sheet ends with the same activation and A1 selection as the other
                ' branches.
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                ' Screen updating is switched back on after the Unmatched edits.
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                ' The down-then-up step leaves A1 as the selected cell.
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            Else
                ' Any sheet whose name matches none of the names above lands here. It gets the
                ' same unhide, hyperlink and copy steps over A to I.
                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy()
                With Globals.ThisWorkbook.ActiveSheet.Columns("A:I")
                    .Hyperlinks.Delete()
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                ' The copy state is cleared before the bound is counted.
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False
                ' Only columns A to E feed the bound here, although the tests read G and H. A row
                ' whose content lies only in F to I, below the last used row of A to E, falls
                ' outside every pass.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                'Data check 1
                If totalfilas > 1 Then
                    ' Bottom-up deletion keeps rows not yet checked at their original numbers. The
                    ' rule is the same blank-or-zero test on G and H.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Empty G and empty H removes the row.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' The whole row is deleted, and the rows below shift up.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero in both columns also removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Empty G with zero H removes the row.
                            seleccion.EntireRow.Delete()
                        ElseIf Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' Zero G with empty H removes the row.
                            seleccion.EntireRow.Delete()
                        End If
                    Next i
                End If
                ' End of If-loops
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                'Data check 2
                If totalfilas > 1 Then
                    ' The bound was recounted from A to E after the deletions before this G fill.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' For example, G empty and H 90 becomes G 0 and H 90.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next i
                End If
                ' The count is taken again from A to E, so the H pass covers the same rows as the
                ' G pass.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                'Data check 3
                If totalfilas > 1 Then
                    ' Empty H cells in rows 2 to the bound become 0.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' For example, G 15 and H empty becomes G 15 and H 0.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next i
                End If
                ' The closing sequence activates the sheet and returns the selection to A1.
                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
                ' Screen updating is turned on after the edits in this branch.
                Globals.ThisWorkbook.Application.ScreenUpdating = True
                ' Stepping to A2 and back leaves A1 selected.
                Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
                Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            End If
            ' Exit Sub leaves after the one branch that ran, so the While never tests seguir a
            ' second time, whatever its value.
            Exit Sub
        End While
    End Sub
End Module
