' Checks the Matched sheet for repeated values and decides whether the grouped summing steps run.
' The two routines are independent and share only module-level flags: seguir gates both,
' parametro1 to parametro10 drive Habilitar, and parametro12 turns on the duplicate check of
' columns G and H.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    ''' <summary>
    ''' Runs the three matching steps and sets parametrohabilitar to True only when options 1 to 7
    ''' are all off and at least one of 8 to 10 is on; otherwise it is set to False, so a flag left by
    ''' an earlier run does not skip this run's one-to-one matching.
    ''' </summary>
    Public Sub Habilitar()

        ' The body always ends in Exit Sub, so it runs at most once; when seguir is False neither
        ' branch runs and parametrohabilitar keeps its earlier value.
        Do While seguir = True
            If parametro1 = False And parametro2 = False And parametro3 = False And parametro4 = False And parametro5 = False And parametro6 = False And parametro7 = False And (parametro8 = True Or parametro9 = True Or parametro10 = True) Then
                SumandoConReferenciasFechas()
                SumandoConReferencias()
                SumandoConFechas()
                parametrohabilitar = True
            Else
                parametrohabilitar = False
            End If
            Exit Sub
        Loop

    End Sub
    Public Sub VerificarDatosDuplicados()

        ' Same one-pass guard: nothing is checked unless seguir and parametro12 are both True.
        Do While seguir = True And parametro12 = True


            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            Dim datos As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells

            ' The scan end is the largest last-filled row across columns A to I, each found by
            ' jumping up from the sheet's final row; if column A ends at row 40 and H at 55,
            ' totalfilas is 55.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                                         Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            ' Row 1 is skipped as the header; if nothing lies below it, totalfilas is 1 and
            ' neither loop runs.
            For i = 2 To totalfilas

                ' Each cell is counted against the whole column range, so every copy is colored:
                ' values 10, 10, 5 color both 10s and leave 5. Zero values are never colored.
                If formula.CountIf(Globals.ThisWorkbook.Worksheets("Matched").Range(datos(2, 7), datos(totalfilas, 7)), datos(i, 7).Value) > 1 Then
                    If datos(i, 7).Value <> 0 Then
                        Globals.ThisWorkbook.Worksheets("Matched").Activate()
                        datos(i, 7).Interior.ColorIndex = 3
                    End If
                End If

            Next i

            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            For i = 2 To totalfilas
                ' Column H is checked on its own, so a value shared only between G and H is not
                ' marked.
                If formula.CountIf(Globals.ThisWorkbook.Worksheets("Matched").Range(datos(2, 8), datos(totalfilas, 8)), datos(i, 8).Value) > 1 Then
                    If datos(i, 8).Value <> 0 Then
                        Globals.ThisWorkbook.Worksheets("Matched").Activate()
                        datos(i, 8).Interior.ColorIndex = 3
                    End If
                End If
            Next i

            Exit Sub
        Loop
    End Sub
End Module
