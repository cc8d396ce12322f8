' Requires at least one of ten matching-rule flags, warning and returning to General Ledger when
' none is set, and records the outcome in seguir.
Partial Module Conciliar

    Public Sub Parametros()

        ' The body runs at most once, and when seguir is already False, nothing is checked.
        While seguir
            Globals.ThisWorkbook.Activate()


            If Not parametro1 And Not parametro2 And Not parametro3 And Not parametro4 And Not parametro5 _
                And Not parametro6 And Not parametro7 And Not parametro8 And Not parametro9 And Not parametro10 Then

                MsgBox("Select some matching rule.", vbCritical, "Bank Reconciliation")

                Globals.ThisWorkbook.Worksheets("General Ledger").Activate()
                Globals.ThisWorkbook.Worksheets("General Ledger").Cells(1, 1).Select()
                seguir = False
                Exit Sub
            Else

                seguir = True
            End If
            Exit Sub
        End While

    End Sub


End Module
