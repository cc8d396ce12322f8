' Labels groups of rows on the "Matched" sheet whose GL and BS amounts offset each other, writing
' a numbered text and a random fill colour into column M. A strict pass runs first, then an
' optional pass that accepts a gap up to ValorTolerancia. It relies on shared variables such as
' seguir, parametro10, totalfilas, y, ValorRepetido and formula. The second method re-sorts the
' sheet by eight key columns.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub VerificarSumandosConFechas()

        ' The While loop ends in Exit Sub, so the body runs at most once; it behaves as an If on
        ' seguir And parametro10.
        While seguir And parametro10

            Globals.ThisWorkbook.Activate()

            Dim Datos As Excel.Range
            Datos = Globals.ThisWorkbook.Worksheets("Matched").Cells

            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")

            Globals.ThisWorkbook.Worksheets("Matched").Activate

            totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row

            Dim FilaInicial As Long

            ' Scanning starts on the row after the last filled cell in column M, so rows labelled
            ' earlier are skipped as long as the labels form a contiguous block above.
            FilaInicial = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1

            y = 1
            Dim creditosGL As Double
            Dim debitosBS As Double
            Dim debitosGL As Double
            Dim creditosBS As Double


            For i = FilaInicial To totalfilas

                ' Column O holds the group size; a group covers rows i to i+ValorRepetido-1, and a
                ' size below 2 leaves row i unlabelled.
                ValorRepetido = Datos.Item(i, 15).Value

                If ValorRepetido >= 2 Then
                    ' Both branches below end with Exit For, so this loop runs only once per group
                    ' and j is never used.
                    For j = i To i + ValorRepetido - 1

                        debitosBS = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "BS",
                        ws.Range(Datos.Item(i, 7), Datos.Item(i + ValorRepetido - 1, 7)))
                        creditosGL = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "GL",
                        ws.Range(Datos.Item(i, 8), Datos.Item(i + ValorRepetido - 1, 8)))

                        creditosBS = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "BS",
                        ws.Range(Datos.Item(i, 8), Datos.Item(i + ValorRepetido - 1, 8)))
                        debitosGL = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "GL",
                        ws.Range(Datos.Item(i, 7), Datos.Item(i + ValorRepetido - 1, 7)))

                        ' A group matches when GL net debits equal BS net credits to two decimals.
                        ' For GL debits 100 and BS credits 100 with the other sums 0, the result
                        ' is (100-0)-(100-0)=0. The "> 0" test stops an all-zero group from
                        ' matching.
                        If Math.Round(Math.Abs((debitosGL - creditosGL) - (creditosBS - debitosBS)), 2) = 0 And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then

                            ws.Range(Datos.Item(i, 13), Datos.Item(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL DATES " & y
                            y = y + 1

                            ' RandBetween(1, 56) picks from Excel's 56-entry colour palette, so
                            ' two groups can get the same colour.
                            ws.Range(Datos.Item(i, 13), Datos.Item(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)

                            ' Changing the For counter skips the rest of the group; Next then adds
                            ' 1, so scanning resumes on the first row after it.
                            i = i + ValorRepetido - 1
                            Exit For

                        Else
                            ' An unbalanced group is still skipped as a whole, so its rows are not
                            ' tested as smaller groups.
                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                    Next
                End If

            Next

            If ValorTolerancia > 0 Then

                Globals.ThisWorkbook.Worksheets("Matched").Activate()

                OrdenarSumandosConFechas()

                ' Both bounds are recomputed because the first pass has written labels in column M
                ' and the sort has rearranged the rows. Datos still points at the sheet's cells,
                ' so it reads the new order.
                totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row

                FilaInicial = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1

                ' The label counter restarts at 1, but this pass uses a different text, so its
                ' labels stay distinct from the strict ones.
                y = 1
                For i = FilaInicial To totalfilas

                    ValorRepetido = Datos.Item(i, 15).Value

                    If ValorRepetido >= 2 Then
                        For j = i To i + ValorRepetido - 1

                            debitosBS = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "BS",
                            ws.Range(Datos.Item(i, 7), Datos.Item(i + ValorRepetido - 1, 7)))
                            creditosGL = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "GL",
                            ws.Range(Datos.Item(i, 8), Datos.Item(i + ValorRepetido - 1, 8)))

                            creditosBS = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "BS",
                            ws.Range(Datos.Item(i, 8), Datos.Item(i + ValorRepetido - 1, 8)))
                            debitosGL = formula.SumIf(ws.Range(Datos.Item(i, 9), Datos.Item(i + ValorRepetido - 1, 9)), "GL",
                            ws.Range(Datos.Item(i, 7), Datos.Item(i + ValorRepetido - 1, 7)))

                            ' Here a gap up to the tolerance is accepted. With a tolerance of 0.5,
                            ' a rounded difference of 0.3 is labelled but 0.6 is not.
                            If Math.Round(Math.Abs((debitosGL - creditosGL) - (creditosBS - debitosBS)), 2) <= ValorTolerancia And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then

                                ws.Range(Datos.Item(i, 13), Datos.Item(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL DATES WITH AMOUNTS WITH TOLERANCE " & y
                                y = y + 1

                                ws.Range(Datos.Item(i, 13), Datos.Item(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)

                                i = i + ValorRepetido - 1
                                Exit For

                            Else
                                i = i + ValorRepetido - 1
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            Exit Sub
        End While
    End Sub

    Sub OrdenarSumandoFinalConFechas()
        ' The same run-once guard as above.
        While seguir And parametro10
            Globals.ThisWorkbook.Activate()
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate

            ws.Columns("A:O").Select()


            With ws.Sort
                .SortFields.Clear()
                ' Rows are ordered by J, then K, A, B, C, H, D and E, all ascending. Rows with
                ' equal J and K values therefore end up next to each other.
                .SortFields.Add(ws.Columns("J:J"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("K:K"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(ws.Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)

                .SetRange(ws.Columns("A:O"))
                ' The first row is treated as a header and stays in place.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit Sub
        End While
    End Sub

End Module
