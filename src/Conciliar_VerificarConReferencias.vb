' Reconciles blocks of related rows on the Matched sheet. For each block of two or more rows below
' the last label in column M, it totals columns G and H separately for rows marked BS and GL in
' column I. When the two sides net to zero, it labels the block in column M and colors it. An
' optional second pass re-sorts the sheet through OrdenarSumandosConReferencias and then accepts
' differences up to ValorTolerancia. OrdenarSumandoFinalConReferencias sorts A:O, and
' SumandoConReferenciasFechas chains the date-based steps in a fixed order.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' The While acts as a guard, not a loop: Exit Sub ends it, so the body runs at most once, and
    ''' only when Seguir and parametro9 are both True.
    ''' </summary>
    Public Sub VerificarSumandosConReferencias()
        While Seguir = True And parametro9 = True
            'Verificacion de sumandos por referencias

            Globals.ThisWorkbook.Activate()
            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Dim creditosBS, debitosGL, debitosBS, creditosGL As Double
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            ' totalfilas is the last filled row in column G, found by jumping up from the sheet's
            ' bottom row; the scan starts one row below the last filled cell in column M, so rows
            ' at or above it are not revisited.
            totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row()
            i = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row() + 1
            y = 1

            For i = i To totalfilas
                ' Column O gives the size of the block starting at row i; single rows are skipped.
                ValorRepetido = datos.Item(i, 15).Value

                If ValorRepetido >= 2 Then

                    ' The body runs once per block: both branches set i to the block's last row
                    ' and exit, so the outer Next moves i to the first row of the next block.
                    For j = i To (i + ValorRepetido - 1)

                        'Sumandos del Codigo y Referencia iguales en Sistema y Banco
                        debitosBS = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", ws.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))
                        creditosGL = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", ws.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))

                        'sumandos del Codigo y Referencia iguales pero rotados en Sistema y Banco

                        creditosBS = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", ws.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))
                        debitosGL = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", ws.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))

                        'Comparacion de resultado

                        If Math.Round(Math.Abs(debitosGL - creditosGL - (creditosBS - debitosBS)), 2) = 0 And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then

                            ' Reached when GL debits minus GL credits equal BS credits minus BS
                            ' debits to the cent, and some sum is positive so an all-zero block is
                            ' not matched. Example: a BS row with 100 in G and GL rows with 60 and
                            ' 40 in H give debitosBS 100, creditosGL 100 and 0 for the others, so
                            ' 0 - 100 - (0 - 100) = 0 and all three rows get the label.
                            ws.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL CODE AND REFERENCE " & y
                            ' y numbers the matched blocks within this pass so each label is
                            ' distinct.
                            y = y + 1

                            ' A random palette index from 1 to 56 shades the block; neighbouring
                            ' blocks can get the same color.
                            ws.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            i = (i + ValorRepetido - 1)
                            Exit For
                        Else
                            i = (i + ValorRepetido - 1)
                            Exit For
                        End If
                    Next

                End If

            Next

            ' The tolerance pass runs only for a positive ValorTolerancia; the sheet is re-sorted
            ' first, so the last row, start row and y are recomputed rather than reused.
            If ValorTolerancia > 0 Then

                'Verificacion de sumandos por referencias con tolerancia configurada

                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                OrdenarSumandosConReferencias()

                totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row()
                i = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row() + 1
                y = 1

                For i = i To totalfilas
                    ValorRepetido = datos.Item(i, 15).Value

                    If ValorRepetido >= 2 Then

                        For j = i To (i + ValorRepetido - 1)

                            'Sumandos del Codigo y Referencia iguales en Sistema y Banco
                            debitosBS = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", ws.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))
                            creditosGL = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", ws.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))

                            'sumandos del Codigo y Referencia iguales pero rotados en Sistema y Banco

                            creditosBS = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", ws.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))
                            debitosGL = formula.SumIf(ws.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", ws.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))

                            'Comparacion de resultado

                            If Math.Round(Math.Abs(debitosGL - creditosGL - (creditosBS - debitosBS)), 2) <= ValorTolerancia And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then

                                ' Here the rounded difference may be up to ValorTolerancia: a BS
                                ' debit of 100 against a GL credit of 99.50 gives 0 - 99.5 - (0 -
                                ' 100) = 0.5, accepted with a tolerance of 1.
                                ws.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL CODE AND REFERENCE AND AMOUNTS WITH TOLERANCE " & y
                                y = y + 1

                                ws.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                                i = (i + ValorRepetido - 1)
                                Exit For
                            Else
                                i = (i + ValorRepetido - 1)
                                Exit For
                            End If
                        Next

                    End If

                Next

            End If

            Exit Sub
        End While
    End Sub

    Public Sub OrdenarSumandoFinalConReferencias()
        ' Same guard as above: the body runs at most once, and only when Seguir and parametro9 are
        ' both True.
        While Seguir = True And parametro9 = True
            'Ordena la conciliacion

            Globals.ThisWorkbook.Activate()
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()
            ws.Columns("A:O").Select()
            ' Existing keys are cleared so keys left from earlier sorts on this sheet do not stack
            ' with these.
            ws.Sort.SortFields.Clear()
            ' Keys apply in the order added: J ascending, then K, A, B and C descending, then H, D
            ' and E ascending.
            ws.Sort.SortFields.Add(Key:=ws.Columns("J:J"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("K:K"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("A:A"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("B:B"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("C:C"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("H:H"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("D:D"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(Key:=ws.Columns("E:E"), SortOn:=XlSortOn.xlSortOnValues, Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            With ws.Sort
                .SetRange(ws.Columns("A:O"))
                ' Row 1 is treated as a header and stays in place.
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With

            Exit Sub

        End While
    End Sub

    Public Sub SumandoConReferenciasFechas()

        ' This guard uses parametro8 instead of parametro9, and the body runs at most once.
        While Seguir = True And parametro8 = True

            ' The four date-based steps run in this order: find repeats, sort, verify sums, then
            ' the final sort.
            RepetidosSumandosConReferenciasFechas()
            OrdenarSumandosConReferenciasFechas()

            VerificarSumandosConReferenciasFechas()
            OrdenarSumandoFinalConReferenciasFechas()

            Exit Sub

        End While

    End Sub

End Module
