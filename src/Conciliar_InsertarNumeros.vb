' Fills helper columns on the Matched sheet so each row carries one amount and that amount's
' integer part. It then writes into column L how many rows share that amount, under the match rule
' chosen by the tolerance value and the parametro flags. The row range runs to the deepest filled
' row across columns A to I, and every count is taken over rows 2 to that row. The routine reads
' the shared fields seguir, parametrohabilitar, ValorTolerancia and parametro1 to parametro7, so
' these must be set before the call. It leaves totalfilas set in module state.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Public Sub InsertarNumeros()


        ' The body ends with Exit Do, so it runs at most once; the loop acts as a guard that skips
        ' all work when seguir is False or parametrohabilitar is True.
        Do While (seguir = True And parametrohabilitar = False)

            Globals.ThisWorkbook.Activate()
            Dim hojacopia As Excel.Range = Globals.ThisWorkbook.Worksheets("Matched").Cells

            Dim hojadestino As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Matched")

            Globals.ThisWorkbook.Worksheets("Matched").Activate()

            totalfilas =
                formula.Max(
                    Globals.ThisWorkbook.Worksheets("Matched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Matched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(
                        Excel.XlDirection.xlUp).Row)

            For i = 2 To totalfilas

                ' Column G is used unless it holds 0. An empty G cell also compares equal to 0, so
                ' such rows take their amount from column H.
                If hojacopia(i, 7).Value = 0 Then
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()

                    hojacopia(i, 10).Value = hojacopia(i, 8).Value
                    ' Int rounds toward negative infinity, so 12.75 gives 12 and -3.2 gives -4;
                    ' column K lets amounts match on whole units when a tolerance is set.
                    hojacopia(i, 11).Value = Int(hojacopia(i, 8).Value)

                Else
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()

                    hojacopia(i, 10).Value = hojacopia(i, 7).Value
                    hojacopia(i, 11).Value = Int(hojacopia(i, 7).Value)
                End If

            Next

            ' Branch order matters: any positive tolerance is handled here and ignores the
            ' parametro flags, so the flag combinations below only apply when the tolerance is 0.
            If ValorTolerancia > 0 Then

                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()

                    ' sumar el de banco  
                    If ValorTolerancia > 0.5 Then
                        ' Above 0.5 both counts are added. For example, an amount found twice in
                        ' column J whose integer part is found three times in column K scores 5.
                        hojacopia(i, 12).Value = formula.CountIf(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value) + formula.CountIf(hojadestino(hojacopia(2, 11), hojacopia(totalfilas, 11)), hojacopia(i, 11).Value)

                    ElseIf ValorTolerancia <= 0.5 Then

                        ' From just above 0 up to 0.5 only the larger of the two counts is kept,
                        ' so the same example scores 3.
                        If formula.CountIf(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value) > formula.CountIf(hojadestino(hojacopia(2, 11), hojacopia(totalfilas, 11)), hojacopia(i, 11).Value) Then
                            hojacopia(i, 12).Value = formula.CountIf(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value)
                        Else
                            hojacopia(i, 12).Value = formula.CountIf(hojadestino(hojacopia(2, 11), hojacopia(totalfilas, 11)), hojacopia(i, 11).Value)
                        End If

                    End If
                Next
            ElseIf parametro1 = True And parametro2 = False And parametro3 = False And parametro4 = False And
                          parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then

                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()
                    ' Only parametro1 set: a row is counted when columns J, A, D and E all equal
                    ' this row's values.
                    hojacopia(i, 12).Value = formula.CountIfs(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value, hojadestino(hojacopia(2, 1),
                     hojacopia(totalfilas, 1)), hojacopia(i, 1).Value, hojadestino(hojacopia(2, 4), hojacopia(totalfilas, 4)), hojacopia(i, 4).Value, hojadestino(hojacopia(2, 5),
                   hojacopia(totalfilas, 5)), hojacopia(i, 5).Value)
                Next

            ElseIf parametro2 = True And parametro1 = False And parametro3 = False And parametro4 = False And
                parametro5 = False And parametro6 = False And parametro7 = False And ValorTolerancia = 0 Then

                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()
                    ' Only parametro2 set: the same multi-column match as the previous branch,
                    ' without column A.
                    hojacopia(i, 12).Value = formula.CountIfs(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value, hojadestino(hojacopia(2, 4),
                   hojacopia(totalfilas, 4)), hojacopia(i, 4).Value, hojadestino(hojacopia(2, 5), hojacopia(totalfilas, 5)), hojacopia(i, 5).Value)
                Next

            ElseIf parametro1 = True And parametro2 = True And parametro3 = True And parametro4 = True And
                          parametro5 = True And parametro6 = True And parametro7 = False And ValorTolerancia = 0 Then

                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()

                    ' Flags 1 to 6 set and flag 7 clear: occurrences of this amount in column G
                    ' are subtracted from its count in column J, so the result can drop to zero or
                    ' below.
                    hojacopia(i, 12).Value = formula.CountIf(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value) - formula.CountIf(hojadestino(hojacopia(2, 7), hojacopia(totalfilas, 7)), hojacopia(i, 10).Value)
                Next

            Else

                'se usa si ningun campo esta clave seleccionado ---------------------

                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Matched").Activate()

                    ' Fallback for every other flag combination: a plain count of this row's
                    ' amount within column J.
                    hojacopia(i, 12).Value = formula.CountIf(hojadestino(hojacopia(2, 10), hojacopia(totalfilas, 10)), hojacopia(i, 10).Value)
                Next


            End If
            Exit Do
        Loop

    End Sub
End Module
