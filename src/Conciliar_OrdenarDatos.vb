' Sorts the rows of the "Matched" worksheet in place through the Excel interop Sort object. It
' first sorts by a fixed eight-key order, then sorts again by a shorter key list when exactly one
' of five option flags is set and the tolerance is zero. Every sort follows the same sequence:
' clear the sheet's sort fields, add keys from most to least significant, set the range and
' options, then Apply. The method reads shared flags (seguir, parametrohabilitar, parametro1 to
' parametro7, ValorTolerancia) that it never changes, so callers must set them before calling it.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    ''' <summary>
    ''' Leaves the "Matched" sheet active with columns A to N selected and its rows reordered; it
    ''' returns nothing, and its only result is the new row order on the sheet.
    ''' </summary>
    Public Sub OrdenarDatos()
        ' Both flags are checked once on entry, and the unconditional Exit While at the end
        ' prevents a second pass, so the body runs zero or one time. With seguir False or
        ' parametrohabilitar True the sheet is left untouched.
        While seguir = True And parametrohabilitar = False
            ' The workbook and then its sheet are activated so that the column Select below acts
            ' on the active sheet, because Select on a range of a sheet that is not active raises
            ' an error.
            Globals.ThisWorkbook.Activate()
            Dim DataSheet As Excel.Worksheet
            ' The sheet is looked up by name, so a workbook without a "Matched" sheet makes this
            ' line throw before any sorting happens.
            DataSheet = Globals.ThisWorkbook.Worksheets("Matched")

            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            ' The sort reads its range from SetRange below, so this selection only sets what the
            ' user sees highlighted afterwards.
            DataSheet.Columns("A:N").Select()


            ' SortFields keep their keys on the worksheet between sorts, so without Clear the keys
            ' added here would be appended after those of an earlier sort and rank below them.
            DataSheet.Sort.SortFields.Clear()
            ' Keys rank in the order they are added. Rows are ordered by J, ties on J by K, and
            ' remaining ties by A, B, C, H, D and finally E, all ascending.
            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)
            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            'Order by Date
            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("A:A"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            ' Order by amount

            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("B:B"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("C:C"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)
            DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
            Order:=Excel.XlSortOrder.xlAscending, _
            DataOption:=Excel.XlSortDataOption.xlSortNormal)

            ' Whole columns are given as the range, so every row below the header is included
            ' however many rows the sheet holds, and blank cells in a key column go after filled
            ' ones.
            With DataSheet.Sort
                .SetRange(DataSheet.Columns("A:N"))
                ' xlYes keeps row 1 fixed as headings, so it is never moved among the data rows.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                ' xlSortColumns reorders whole rows from top to bottom, which keeps each row's
                ' fourteen cells together.
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                ' xlPinYin only affects how Chinese text is ordered; numbers, dates and Latin text
                ' sort the same either way.
                .SortMethod = Excel.XlSortMethod.xlPinYin
                ' Apply performs the sort using the fields and options set above and changes the
                ' cells directly, so there is no separate copy to write back.
                .Apply()
            End With

            ' This block and the four like it below are mutually exclusive: each needs exactly one
            ' of parametro1 to parametro7 True and ValorTolerancia equal to 0, so at most one
            ' re-sort runs. If parametro6 or parametro7 is the flag set, or the tolerance is not
            ' zero, only the eight-key order above remains.
            If parametro1 = True And parametro2 = False And parametro3 = False And parametro4 = False And parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                DataSheet.Columns("A:N").Select()


                ' Clearing here drops the eight keys of the first sort, so the re-sort uses only
                ' the keys added in this block.
                DataSheet.Sort.SortFields.Clear()
                ' For this option the order is J, K, A, D, E, H. Columns B and C are no longer
                ' keys, and H moves from ahead of D and E to after them.
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                'Order by Date
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("A:A"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                ' Order by amount
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                With DataSheet.Sort
                    .SetRange(DataSheet.Columns("A:N"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If

            ' Example: with only parametro2 True and ValorTolerancia 0, rows end up ordered by J,
            ' K, D, E and H. Column A, a key in the first sort, is not a key here, so no key in
            ' this block decides the order of two rows that differ only in A.
            If parametro2 = True And parametro1 = False And parametro3 = False And parametro4 = False And parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                DataSheet.Columns("A:N").Select()

                DataSheet.Sort.SortFields.Clear()
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                ' Order by amount
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                With DataSheet.Sort
                    .SetRange(DataSheet.Columns("A:N"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If

            ' Uses the same five keys as the parametro2 block (J, K, D, E, H), so options 2 and 3
            ' produce the same row order.
            If parametro3 = True And parametro1 = False And parametro2 = False And parametro4 = False And parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                DataSheet.Columns("A:N").Select()

                DataSheet.Sort.SortFields.Clear()
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                ' Order by amount
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                With DataSheet.Sort
                    .SetRange(DataSheet.Columns("A:N"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If

            ' Works like options 2 and 3 but with E ahead of D. Rows tied on J and K are ordered
            ' by E first, and D only breaks ties on E.
            If parametro4 = True And parametro1 = False And parametro2 = False And parametro3 = False And parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                DataSheet.Columns("A:N").Select()

                DataSheet.Sort.SortFields.Clear()
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                ' Order by amount
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                With DataSheet.Sort
                    .SetRange(DataSheet.Columns("A:N"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If
            ' Uses the same six keys in the same order as the parametro1 block (J, K, A, D, E, H),
            ' so options 1 and 5 give the same result.
            If parametro5 = True And parametro1 = False And parametro2 = False And parametro3 = False And parametro4 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                DataSheet.Columns("A:N").Select()

                DataSheet.Sort.SortFields.Clear()
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("J:J"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("K:K"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                ' Order by amount
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("A:A"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("D:D"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("E:E"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)
                DataSheet.Sort.SortFields.Add(Key:=DataSheet.Columns("H:H"), _
                Order:=Excel.XlSortOrder.xlAscending, _
                DataOption:=Excel.XlSortDataOption.xlSortNormal)

                With DataSheet.Sort
                    .SetRange(DataSheet.Columns("A:N"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If

            ' Ends the loop after the first pass so seguir and parametrohabilitar are not tested
            ' again. Without it the sorts would repeat forever whenever both flags allow entry,
            ' because nothing inside the loop changes them.
            Exit While
        End While
    End Sub
End Module
