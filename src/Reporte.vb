' Checks and cleans the General Ledger, Bank Statement and Unmatched sheets of this workbook so
' that a bank reconciliation statement can be built from them. PruebaReporte does all the work in
' one pass. It first confirms which sheets exist. It then prepares General Ledger and Bank
' Statement in the same way, and finally prunes and validates Unmatched. Each failed check shows a
' message box, often selects A1 of the sheet at fault, sets seguir to False and leaves the Sub.
' Only a run that passes every check reaches Exit Do with seguir unchanged, so a caller can read
' seguir afterwards to learn whether the data is ready.
Imports Microsoft.Office.Interop

Partial Module Reporte


    Sub PruebaReporte()
        ' The body runs at most once, because every path ends in Exit Sub or in the Exit Do at the
        ' bottom. If seguir is False on entry, nothing at all happens, so the caller must set it
        ' to True before each call.
        Do While seguir = True

            'REVISA EXISTENCIA DE HOJAS
            Globals.ThisWorkbook.Activate()
            ' contarhojas is taken once here and used by the four existence scans below. None of
            ' those scans adds or removes a sheet, so the count stays valid until it is taken
            ' again before the Bank Statement and Unmatched sections.
            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            'SI EXISTE HOJA DE RESUMEN DE BANCOS, LE PIDE ELIMINAR PARA POR DESPLIEGUE DE SISTEMA GENERARLA FECHA EN FORMATO FECHA, SINO LE DICE SE PUEDE CAMBIAR EL NOMBRE PARA MANTENER LOS DATOS
            For i = 1 To contarhojas
                ' An existing output sheet blocks the run instead of being overwritten. The
                ' message asks the user to delete or rename it, and that sheet is shown with A1
                ' selected so the user can act at once. Exit Sub inside the For loop also ends the
                ' scan at the first match.
                If Globals.ThisWorkbook.Worksheets(i).Name = "Bank Reconciliation Statement" Then
                    MsgBox("Delete Bank Reconciliation Statement Sheet." & vbCrLf & "If you want to keep this data, change the name of the sheet.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                    Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Activate()
                    Globals.ThisWorkbook.Worksheets("Bank Reconciliation Statement").Cells(1, 1).Select()
                    seguir = False
                    Exit Sub
                End If
            Next

            'INICIA PREPARACION DE DATOS DE GENERAL LEDGER

            'SI NO EXISTE HOJA DE MAYOR GENERAL, ADVIERTE Y SALE
            x = 0
            ' Only a count of zero matters here, because Excel does not allow two sheets with the
            ' same name. The same count-and-test pattern repeats below for Bank Statement, Matched
            ' and Unmatched.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "General Ledger" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                ' Missing sheets are reported with the Exclamation style, while bad data further
                ' down is reported with the Critical style. Either way seguir becomes False before
                ' the Sub is left.
                MsgBox("There is not General Ledger Sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            'SI NO HAY HOJA DE ESTADO DE CUENTA DEL BANCO, LE INFORMA Y SALE
            x = 0
            ' Bank Statement is required here along with General Ledger, before any sheet is
            ' edited. It is looked up again later, at the start of its own section.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Bank Statement" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                MsgBox("There is not Bank Statement Sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            'REVISA EXISTENCIA DE HOJA MATCHED
            x = 0
            ' Matched must exist for the run to continue, even though no cell of it is used below.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Matched" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                MsgBox("There is not Matched Sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            'REVISA EXISTENCIA DE HOJA UNMATCHED
            x = 0
            ' Unmatched is tested here with the others, so a missing Unmatched sheet stops the run
            ' before General Ledger or Bank Statement is changed.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Unmatched" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                MsgBox("There is not Unmatched Sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            totalfilas = formula.CountA(Globals.ThisWorkbook.Worksheets("General Ledger").Range(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(2, 1), Globals.ThisWorkbook.Worksheets("General Ledger").Cells(Globals.ThisWorkbook.Application.Rows.Count, 9)))
            If totalfilas = 0 Then
                Globals.ThisWorkbook.Worksheets("General Ledger").Activate()
                Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1).Select()
                MsgBox("No data in General Ledger Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            ' Any value in column J or further right, in any row including the header, counts as
            ' out of range. For example, a single note typed in K5 gives a count of 1 and rejects
            ' the sheet, so all data must fit in columns A to I.
            totalfilas = formula.CountA(Globals.ThisWorkbook.Worksheets("General Ledger").Range(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 10), Globals.ThisWorkbook.Worksheets("General Ledger").Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)))
            If totalfilas > 0 Then
                Globals.ThisWorkbook.Worksheets("General Ledger").Activate()
                Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1).Select()
                MsgBox("Data out of range in General Ledger Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            ' The sheet must be active at this point, because the Select calls below only work on
            ' the active sheet and TextToColumns acts on Application.Selection.
            Globals.ThisWorkbook.Worksheets("General Ledger").Activate()

            'COPIA Y PEGA SOLO VALORES EN DATOS DE MAYOR GENERAL
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("A:I").Copy()
            With Globals.ThisWorkbook.Worksheets("General Ledger").Columns("A:I")
                .PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                .Hyperlinks.Delete()
                .EntireRow.Hidden = False
                .EntireColumn.Hidden = False
            End With
            ' Turning CutCopyMode off clears the copy marquee that Copy left on the sheet, before
            ' the next step selects other ranges.
            Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False

            Globals.ThisWorkbook.Worksheets("General Ledger").Activate()

            'SEPARA COLUMNAS DE MAYOR GENERAL
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("A").Select()
            With seleccion
                ' Splitting a column on Tab writes its cells back in place, starting at row 1 of
                ' the same column. When a cell has no tab, it stays in its own column but is
                ' entered again, so numbers and dates stored as text become real numbers and
                ' dates. A cell that does contain a tab spills its later parts into the columns to
                ' its right and overwrites them.
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("A1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            ' The same re-entry is repeated for columns D to I, while B and C are left as they are
            ' on this sheet. Each column is selected first because the call works on the current
            ' selection, and the Range argument only sets where the output starts.
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("D").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("D1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("E").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("E1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("F").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("F1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("G").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("G1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("H").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("H1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            ' With TrailingMinusNumbers set to True, a text value such as 150- comes back as the
            ' number -150. This changes the sign that the numeric checks further down will see.
            Globals.ThisWorkbook.Worksheets("General Ledger").Columns("I").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("I1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With

            'ELIMINA LOS DIBUJOS
            Globals.ThisWorkbook.ActiveSheet.DrawingObjects.Delete()

            'REGRESA AREA DE TRABAJO A POSICION DE GENERAL LEDGER
            Globals.ThisWorkbook.Worksheets("General Ledger").Activate()

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE GENERAL LEDGER
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("General Ledger").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("General Ledger").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'COMPLETA CON CERO DEBIT O CREDIT VACIO
            For i = 2 To totalfilas
                If i > totalfilas Then Exit For
                ' IsNumeric is False for an empty cell and for text that does not look like a
                ' number. So a row with both amounts empty, or with text on either side, is left
                ' as it is. The ElseIf branch is only tried when the first test fails.
                If IsNumeric(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 7).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 8).Value) = True Then Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 8).Value = 0 Else If IsNumeric(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 8).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 7).Value) = True Then Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 7).Value = 0
            Next

            'BUSCA ERRORES DE COLUMNA BALANCE EN DATOS DE MAYOR GENERAL
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    If formula.IsError(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 9)) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1").Select()
                    MsgBox(x & " cell(s) in Balance Column with no numeric data in General Ledger Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'ERROES COLUMNAS BAL
            If totalfilas >= 2 Then
                ' Blank Balance cells become 0 before the numeric test below, so an empty Balance
                ' is accepted. The order matters: errors are reported by the check above, blanks
                ' are set to 0 here, and only what is still non-numeric fails below.
                For i = 2 To totalfilas
                    If IsNothing(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 9).Value) = True Then Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 9).Value = 0
                Next
            End If

            'BUSCA ERRORES DE COLUMNA BALANCE EN DATOS DE MAYOR GENRAL
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' For example, rows whose Balance is 1200, blank and n/a give x = 1. The blank
                    ' was already set to 0, and only the text is counted.
                    If IsNumeric(Globals.ThisWorkbook.Worksheets("General Ledger").Cells(i, 9).Value) = False Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("General Ledger").Range("A1").Select()
                    MsgBox(x & " cell(s) in Balance Column with no numeric data in General Ledger Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'REGRESA A CELDA A1 DE GENERAL LEDGER
            Globals.ThisWorkbook.Worksheets("General Ledger").Activate()
            ' Leaves General Ledger with A1 selected. The down-then-up Offset pair ends on A1
            ' again.
            Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()

            'INICIA PREPARACION DE DATOS EN HOJA BANK STATEMENT

            'SI NO HAY HOJA DE STATEMENT DEL BANCO, ADVIERTE Y SALE DE INMEDIATO
            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' The sheet count is taken fresh and Bank Statement is looked up again here, so this
            ' section does not depend on the scan made at the top.
            x = 0
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Bank Statement" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                MsgBox("There is not Bank Statement sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            totalfilas = formula.CountA(Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(2, 1), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(Globals.ThisWorkbook.Application.Rows.Count, 9)))
            If totalfilas = 0 Then
                Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()
                Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()
                MsgBox("No data in Bank Statement Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            totalfilas = formula.CountA(Globals.ThisWorkbook.Worksheets("Bank Statement").Range(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 10), Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)))
            If totalfilas > 0 Then
                Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()
                Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()
                MsgBox("Data out of range in Bank Statement Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()

            'COPIA Y PEGA SOLO VALORES EN HOJA BANK STATEMENT
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("A:I").Copy()
            ' Bank Statement gets the same values-only paste, hyperlink removal and unhiding as
            ' General Ledger, so both sheets reach their checks in the same form.
            With Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("A:I")
                .PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                .Hyperlinks.Delete()
                .EntireRow.Hidden = False
                .EntireColumn.Hidden = False
            End With
            Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False

            Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()

            'SEPARA COLUMNAS EN HOJA BANK STATEMENT
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("A").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("A1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("D").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("D1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("E").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("E1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("F").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("F1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("G").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("G1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("H").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("H1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Bank Statement").Columns("I").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("I1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With

            'ELIMINA LOS DIBUJOS
            Globals.ThisWorkbook.ActiveSheet.DrawingObjects.Delete()

            'REGRESA AREA DE TRABAJO A POSICION DE BANK STATEMENT
            Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE BANK STATEMENT
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Bank Statement").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Bank Statement").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'COMPLETA CON CERO DEBIT O CREDIT VACIO
            For i = 2 To totalfilas
                ' Bank Statement amounts follow the same zero-fill rule. A number in Debit or
                ' Credit with the other cell empty puts 0 in the empty one, and rows with both
                ' empty or with text are skipped.
                If i > totalfilas Then Exit For
                If IsNumeric(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 7).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 8).Value) = True Then Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 8).Value = 0 Else If IsNumeric(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 8).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 7).Value) = True Then Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 7).Value = 0
            Next

            'BUSCA ERRORES DE COLUMNA BALANCE EN DATOS DE HOJA BANK STATEMENT
            x = 0
            ' Unlike the General Ledger version, these checks activate Bank Statement and select
            ' its A1 before the message, so the user lands on the sheet that failed.
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    If formula.IsError(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 9)) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Balance Column with no numeric data in Bank Statement Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'ERRORES COLUMNA BAL
            If totalfilas >= 2 Then
                ' An empty Balance becomes 0 here as well, between the error check above and the
                ' numeric check below, so only text or other non-numeric values are reported.
                For i = 2 To totalfilas
                    If IsNothing(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 9).Value) = True Then Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 9).Value = 0
                Next
            End If

            'BUSCA ERRORES DE COLUMNA BAL DATOS DE HOJA BANK STATEMENT
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    If IsNumeric(Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(i, 9).Value) = False Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()
                    Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Balance Column with no numeric data in Bank Statement Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'REGRESA A CELDA A1 DE BANK STATEMENT
            Globals.ThisWorkbook.Worksheets("Bank Statement").Activate()
            ' Leaves Bank Statement active with A1 selected before Unmatched is prepared.
            Globals.ThisWorkbook.Worksheets("Bank Statement").Cells(1, 1).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()

            'INICIA PREPARACION DE DATOS EN HOJA UNMATCHED

            'SI NO HAY HOJA UNMATCHED, ADVIERTE Y SALE DE INMEDIATO
            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' Unmatched is looked up again with a fresh sheet count before its own preparation
            ' begins.
            x = 0
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Worksheets(i).Name = "Unmatched" Then
                    x += 1
                End If
            Next
            If x = 0 Then
                MsgBox("There is not Unmatched Sheet to do Bank Reconciliation Statement.", MsgBoxStyle.Exclamation, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            'preparar unmatched
            totalfilas = formula.CountA(Globals.ThisWorkbook.Worksheets("Unmatched").Range(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 10), Globals.ThisWorkbook.Worksheets("Unmatched").Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)))
            ' Unmatched has no empty-sheet check. Only content in column J or further right stops
            ' the run here, so an Unmatched sheet with no rows can pass every check below.
            If totalfilas > 0 Then
                Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                MsgBox("Data out of range in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                seguir = False
                Exit Sub
            End If

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()

            'QUITA HIPERVINCULOS Y MUESTRA FILAS Y COLUMNAS OCULTAS EN HOJA UNMATCHED
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("A:I").Copy()
            ' Unlike the other two sheets, nothing is pasted back, so formulas in Unmatched stay
            ' formulas. Only the hyperlinks are removed and the hidden rows and columns shown.
            With Globals.ThisWorkbook.Worksheets("Unmatched").Columns("A:I")
                .Hyperlinks.Delete()
                .EntireRow.Hidden = False
                .EntireColumn.Hidden = False
            End With
            Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()

            'SEPARA COLUMNAS EN HOJA UNMATCHED
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("A").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("A1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("D").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("D1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("E").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("E1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("F").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("F1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            Globals.ThisWorkbook.Worksheets("Unmatched").Columns("I").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("I1"), Excel.XlTextParsingType.xlDelimited, Excel.XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True, Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With

            'ELIMINA LOS DIBUJOS EN HOJA UNMATCHED
            Globals.ThisWorkbook.ActiveSheet.DrawingObjects.Delete()

            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'BORRAR FILAS CON DEBIT Y CREDIT IGUALES
            For i = totalfilas To 2 Step -1
                ' Every deletion pass runs from the last row up to row 2. Deleting row i shifts up
                ' only the rows below it, which have already been visited. A downward loop would
                ' skip the row that moves into position i.
                If i > totalfilas Then Exit For
                ' This removes offsetting rows, where Debit equals Credit and neither is zero. For
                ' example, Debit 150 and Credit 150 is deleted, while 150 and 40 is kept and is
                ' caught later by the both-columns check. Zero pairs are left for the next pass,
                ' and text, which is never compared with zero, for the text pass.
                If VarType(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) <> vbString AndAlso Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value = Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value AndAlso Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value <> 0 AndAlso Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value <> 0 Then
                    ' EntireRow.Delete removes the whole sheet row, including any cells beyond
                    ' column I, and moves every row below it up by one.
                    seleccion = Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'BORRAR FILAS CON DATOS EN DEBIT Y CREDIT VACIOS
            For i = totalfilas To 2 Step -1
                ' totalfilas was worked out again just before this loop, because the previous pass
                ' may have deleted rows.
                If i > totalfilas Then Exit For
                ' In this late-bound comparison a blank cell compares equal to 0. So this removes
                ' rows where both amounts are 0, both are blank, or one is blank and the other is
                ' 0. A Debit that is text is not compared and is left for the text pass.
                If VarType(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) <> vbString AndAlso Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value = 0 AndAlso Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value = 0 Then
                    seleccion = Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'BORRAR FILAS TEXTO
            For i = totalfilas To 2 Step -1
                If i > totalfilas Then Exit For
                ' A row is deleted only when Debit and Credit are both strings, for example a
                ' repeated header row that reads Debit and Credit. A row with text on one side
                ' only is kept and is reported by the IsText check further down.
                If VarType(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) = vbString And VarType(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) = vbString Then
                    seleccion = Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'BORRAR FILAS VACIAS EN COLUMNAS DE UNMATCHED
            For i = totalfilas To 2 Step -1
                If i > totalfilas Then Exit For
                ' IsNothing is true only for an empty cell's Value, so a cell holding 0 does not
                ' count as blank in this pass. Only rows with both amounts truly empty are
                ' removed.
                If IsNothing(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) = True And IsNothing(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) = True Then
                    seleccion = Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'COMPLETA CON CERO DEBIT O CREDIT VACIO
            For i = 2 To totalfilas
                If i > totalfilas Then Exit For
                ' Zero-filling runs before the checks below, so one-sided rows have 0 in the
                ' empty column when Debit and Credit are tested. This is the same rule applied
                ' earlier to the other two sheets.
                If IsNumeric(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) = True Then Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value = 0 Else If IsNumeric(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) And IsNothing(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) = True Then Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value = 0
            Next

            'VALIDACION DE DATOS DEB
            x = 0
            ' IsText counts rows with text on either side. For example, Debit abc with Credit 0
            ' counts as one. Rows with text on both sides were removed by the text pass, so what
            ' is found here is one-sided text.
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    If formula.IsText(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) Or formula.IsText(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Debit or Credit Column with no numeric data in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'ERRORES COLUMNAS DEB
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' Every remaining Debit and Credit must pass IsNumeric, and one failing side
                    ' is enough to count the row.
                    If IsNumeric(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value) = False Or IsNumeric(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value) = False Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Debit or Credit Column with no numeric data in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'VALIDACION DE DATOS DEB
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' Error values in Debit or Credit are counted here, and they are reported with
                    ' the same no-numeric-data message as the checks above.
                    If formula.IsError(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7)) Or formula.IsError(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8)) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Debit or Credit Column with no numeric data in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'ERRORES COLUMNAS DEB
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' Each remaining row must have only one nonzero side. After the zero-fill,
                    ' Debit 75 with Credit 0 passes, while a row with both sides nonzero is
                    ' counted.
                    If Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value <> 0 And Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value <> 0 Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) with data in Debit and Credit Column in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'ERRORES COLUMNAS DEB
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' Amounts must be zero or positive. For example, Debit -20 with Credit 0
                    ' counts one row, and any count stops the run.
                    If Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 7).Value < 0 Or Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 8).Value < 0 Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) in Debit or Credit Column with negative number(s) in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'VALIDACION DE FECHAS EN UNMATCHED
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' Dates in column A are checked in two steps. Error values are counted first,
                    ' then any other content that is not a date.
                    If formula.IsError(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1)) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) with no date(s) in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'VALIDACION DE FECHAS EN UNMATCHED
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    ' A blank date is allowed, and only a non-blank value that IsDate rejects is
                    ' counted. For example, pending in column A counts, while an empty A cell does
                    ' not.
                    If Not IsNothing(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1).Value) And Not IsDate(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 1).Value) Then x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) with no date(s) in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            'VALIDACION DE ORIGEN EN UNMATCHED
            x = 0
            If totalfilas >= 2 Then
                For i = 2 To totalfilas
                    If CStr(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 9).Value) = "GL" Or CStr(Globals.ThisWorkbook.Worksheets("Unmatched").Cells(i, 9).Value) = "BS" Then Continue For
                    x += 1
                Next
                If x > 0 Then
                    Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
                    Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
                    MsgBox(x & " cell(s) without Origin in Unmatched Sheet.", MsgBoxStyle.Critical, "Bank Reconciliation")
                    seguir = False
                    Exit Sub
                End If
            End If

            'DEFINICION DE NUMERO DE FILAS CON DATOS EN COLUMNAS DE UNMATCHED
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Unmatched").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Unmatched").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            ' On the success path, Unmatched is left active with A1 selected. Exit Do leaves the
            ' loop without touching seguir, so it is still True when the Sub returns.
            Globals.ThisWorkbook.Worksheets("Unmatched").Activate()
            Globals.ThisWorkbook.Worksheets("Unmatched").Cells(1, 1).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(1, 0).Select()
            Globals.ThisWorkbook.Application.ActiveCell.Offset(-1, 0).Select()
            Exit Do

        Loop
    End Sub

End Module
