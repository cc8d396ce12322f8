' Reconciles rows on the Matched sheet in groups. VerificarSumandosConReferenciasFechas reads each
' group's size from column O and sums the debit (G) and credit (H) columns separately for rows
' tagged BS and GL in column I. When the GL net equals the BS net, it labels the group in column
' M, and it repeats the check with a tolerance after re-sorting.
' OrdenarSumandoFinalConReferenciasFechas re-sorts columns A to O by a fixed key order, and
' SumandoConFechas runs another chain of steps in order. Each Public Sub is wrapped in a While
' that runs at most once, so its body is skipped unless seguir and its own parametro flag are
' True.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Public Sub VerificarSumandosConReferenciasFechas()
        While seguir = True And parametro8 = True
            'Nombre: Verificar Sumandos Con Referencias Fechas
            'Evaluar los Sumandos faltantes que coincidan en montos sumados, Referencia y fechas Para Marcar.
            Globals.ThisWorkbook.Activate()

            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Dim wsOperacion As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")

            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            ' Column G bounds the data, and the scan starts below the last filled label in column
            ' M, so rows above it are not re-examined. If column M holds nothing below row 1,
            ' scanning starts at row 2.
            totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            Dim primerafila As Long = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1

            ' y numbers the matched groups within this pass, so each group gets a distinct label
            ' suffix.
            y = 1
            For i = primerafila To totalfilas
                ' Column O is read as the size of the group starting at row i. Values below 2 mean
                ' a single row, which cannot be a sum of parts, so it is passed over.
                ValorRepetido = datos(i, 15).Value
                If ValorRepetido >= 2 Then
                    ' This inner loop never runs more than once, because both branches end with
                    ' Exit For, so each group is evaluated a single time.
                    For j = i To i + ValorRepetido - 1
                        ' The four SumIf calls split the group's amounts by the tag in column I,
                        ' with column G as the debit side and column H as the credit side, for BS
                        ' and GL rows separately.
                        Dim debitosBS As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", wsOperacion.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))
                        Dim creditosGL As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", wsOperacion.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))

                        Dim creditosBS As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", wsOperacion.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))
                        Dim debitosGL As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", wsOperacion.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))

                        ' A group matches when the GL net (debits minus credits) equals the BS net
                        ' taken the other way round, rounded to two decimals, and not every amount
                        ' is zero. Example: a GL debit of 100 against BS credits of 60 and 40
                        ' gives 100 - 0 and 100 - 0, a difference of 0, so all three rows are
                        ' labeled.
                        If Math.Round(Math.Abs((debitosGL - creditosGL) - (creditosBS - debitosBS)), 2) = 0 And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then
                            wsOperacion.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL CODE ,REFERENCE AND DATES " & y
                            y = y + 1
                            ' Each matched group gets a random palette colour from 1 to 56 to set
                            ' it apart visually, though two groups can draw the same colour.
                            wsOperacion.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            ' Moving the counter to the group's last row makes Next land on the
                            ' row after the group, so no row inside a group is tested as the start
                            ' of another group.
                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                        ' Unmatched groups are skipped whole in the same way.
                        i = i + ValorRepetido - 1
                        Exit For
                    Next
                End If
            Next

            ' The second pass runs only when a tolerance is set. It re-sorts the sheet and
            ' recomputes both bounds, since the sort moves rows and the new labels change the last
            ' filled cell of column M.
            If ValorTolerancia > 0 Then
                Globals.ThisWorkbook.Worksheets("Matched").Activate()
                OrdenarSumandosConReferenciasFechas()
                totalfilas = Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
                primerafila = Globals.ThisWorkbook.Worksheets("Matched").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1

                ' Numbering restarts at 1, but the label text differs, so tolerance groups stay
                ' distinguishable from exact ones.
                y = 1
                For i = primerafila To totalfilas
                    ValorRepetido = datos(i, 15).Value
                    If ValorRepetido >= 2 Then
                        For j = i To i + ValorRepetido - 1
                            Dim debitosBS As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", wsOperacion.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))
                            Dim creditosGL As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", wsOperacion.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))

                            Dim creditosBS As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "BS", wsOperacion.Range(datos(i, 8), datos(i + ValorRepetido - 1, 8)))
                            Dim debitosGL As Double = formula.SumIf(wsOperacion.Range(datos(i, 9), datos(i + ValorRepetido - 1, 9)), "GL", wsOperacion.Range(datos(i, 7), datos(i + ValorRepetido - 1, 7)))

                            ' This is the same test as the exact pass, but a net difference up to
                            ' ValorTolerancia is accepted. With a tolerance of 0.05, nets of
                            ' 100.00 and 99.97 differ by 0.03 and match.
                            If Math.Round(Math.Abs((debitosGL - creditosGL) - (creditosBS - debitosBS)), 2) <= ValorTolerancia And (debitosGL > 0 Or creditosGL > 0 Or debitosBS > 0 Or creditosBS > 0) Then
                                wsOperacion.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Value = "PARTIAL WITH EQUAL CODE ,REFERENCE AND DATES AND AMOUNTS WITH TOLERANCE " & y
                                y = y + 1
                                wsOperacion.Range(datos(i, 13), datos(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                                i = i + ValorRepetido - 1
                                Exit For
                            End If
                            i = i + ValorRepetido - 1
                            Exit For
                        Next
                    End If
                Next
            End If
            Exit While
        End While
    End Sub
    Public Sub OrdenarSumandoFinalConReferenciasFechas()
        While seguir = True And parametro8 = True
            Globals.ThisWorkbook.Activate()
            Dim wsOperacion As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")
            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            wsOperacion.Columns("A:O").Select()

            wsOperacion.Sort.SortFields.Clear()
            ' Sort keys take priority in the order they are added: J, then K, then A, B, C, H, D
            ' and E, all ascending.
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("J:J"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("K:K"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)

            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("A:A"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("B:B"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("C:C"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("H:H"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("D:D"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            wsOperacion.Sort.SortFields.Add(Key:=wsOperacion.Columns("E:E"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)

            With wsOperacion.Sort
                .SetRange(wsOperacion.Columns("A:O"))
                ' Row 1 is treated as a header and stays in place.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit While
        End While
    End Sub

    Public Sub SumandoConFechas()
        While seguir = True And parametro10 = True

            ' The four steps run in fixed order, with verification placed between the two sorts.
            RepetidosSumandosConFechas()
            OrdenarSumandosConFechas()
            VerificarSumandosConFechas()
            OrdenarSumandoFinalConFechas()

            Exit While
        End While
    End Sub
End Module
