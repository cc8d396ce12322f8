' Highlights groups of rows on the Matched sheet whose column J values agree within
' ValorTolerancia and whose column M cells are all empty. The first pass colours the nonzero cells
' of column G and the second pass colours those of column H. Each pass walks up from row 2 and
' starts each search the column L count of rows back. It then jumps the outer index past the
' group, or to the row where the search stopped.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub PorVerificarDuplicados()
        ' Exit While ends the body after one pass, so this loop works as a guard on seguir and
        ' parametro12.
        While seguir And parametro12
            Globals.ThisWorkbook.Activate()
            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells
            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            ' The last row is the largest of the bottom-most filled rows in columns A to I. Each
            ' is found with End(xlUp) from the sheet's last row.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Dim contador, repeticiones, filaciclo, primera As Long

            For i = 2 To totalfilas 'PorVerificarDEBE
                valorCelda1 = datos(i, 10).Value

                ValorRepetido = datos(i, 12).Value
                contador = 0
                repeticiones = 0

                ' The column L count moves the start back so that earlier rows with the same value
                ' join the group.
                For j = i - ValorRepetido To totalfilas 'i - cantidad de veces que se repite el valor
                    If j > 1 Then

                        ' Values are rounded to two decimals before the tolerance test, so small
                        ' floating-point remainders don't split a group.
                        If formula.Round(Math.Abs(datos(j, 10).Value - valorCelda1), 2) <= ValorTolerancia Then

                            ' Only rows with an empty column M add to contador, but repeticiones
                            ' counts every match, so one filled M cell blocks the group.
                            If datos(j, 13).Value = Nothing Then
                                contador = contador + 1
                            End If
                            If repeticiones = 0 Then primera = j
                            repeticiones = repeticiones + 1

                        ElseIf datos(j, 10).Value > valorCelda1 Then
                            ' The scan stops at the first value above the reference, which treats
                            ' column J as sorted ascending.
                            Exit For
                        End If

                    Else
                        ' A start at or above row 1 is reset to 1, so Next resumes at 2 and the
                        ' header row is skipped. For example, i=3 with a count of 4 starts at -1
                        ' and goes on at 2.
                        j = 1
                    End If
                Next

                ' A group needs at least two matches, all with an empty column M.
                If (contador >= 2) And (contador = repeticiones) Then
                    ' The group is taken as contador rows from its first counted row, which may lie
                    ' above i. For example, primera=4 and contador=3 mark rows 4 to 6.
                    filaciclo = contador + primera - 1
                    For j = primera To filaciclo
                        If datos(j, 7).Value <> 0 Then
                            ' ColorIndex 6 is yellow in the default palette.
                            datos(j, 7).Interior.ColorIndex = 6
                        End If
                    Next
                    ' Jumps past the group. For example, primera=4 and repeticiones=3 give i=6, and
                    ' Next resumes at 7.
                    i = primera + repeticiones - 1
                Else
                    ' The next i is the row where the scan stopped. A break at j=8 gives i=7, and
                    ' Next resumes at 8. A full scan leaves j at totalfilas+1, which ends the
                    ' loop.
                    i = j - 1
                End If
            Next


            ' This pass repeats the first one on the same column J, L and M data but colours
            ' column H.
            For i = 2 To totalfilas 'PorVerificarHABER
                valorCelda1 = datos(i, 10).Value

                ValorRepetido = datos(i, 12).Value
                contador = 0
                repeticiones = 0

                For j = i - ValorRepetido To totalfilas 'i - cantidad de veces que se repite el valor
                    If j > 1 Then

                        If formula.Round(Math.Abs(datos(j, 10).Value - valorCelda1), 2) <= ValorTolerancia Then

                            If datos(j, 13).Value = Nothing Then
                                contador = contador + 1
                            End If
                            If repeticiones = 0 Then primera = j
                            repeticiones = repeticiones + 1

                        ElseIf datos(j, 10).Value > valorCelda1 Then
                            Exit For
                        End If

                    Else
                        j = 1
                    End If
                Next

                If (contador >= 2) And (contador = repeticiones) Then
                    filaciclo = contador + primera - 1
                    For j = primera To filaciclo
                        If datos(j, 8).Value <> 0 Then
                            datos(j, 8).Interior.ColorIndex = 6
                        End If
                    Next
                    i = primera + repeticiones - 1
                Else
                    i = j - 1
                End If
            Next

            Exit While
        End While


    End Sub

    ''' <summary>
    ''' Runs the four routines once, in this order, only when seguir and parametro9 are both true.
    ''' </summary>
    Public Sub SumandoConReferencias()
        While seguir And parametro9
            RepetidosSumandosConReferencias()
            OrdenarSumandosConReferencias()
            VerificarSumandosConReferencias()
            OrdenarSumandoFinalConReferencias()
            Exit While
        End While
    End Sub

End Module
