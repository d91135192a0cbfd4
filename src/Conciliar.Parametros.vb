' Checks that at least one of nine module-level flags is set, and records the result in the shared
' seguir flag.
Partial Module Conciliar

    Sub Parametros()
        ' Runs only if seguir is already True, and both branches exit, so the body runs at most
        ' once.
        While seguir
            Globals.ThisWorkbook.Activate()

            If parametro1 = False And parametro2 = False And parametro3 = False And parametro4 = False And parametro5 = False And parametro6 = False And parametro7 = False And parametro8 = False And parametro9 = False Then
                MsgBox("Seleccione algún parámetro.", vbCritical, "Conciliar Banco")
                Globals.ThisWorkbook.Worksheets("Mayor Contable").Activate
                Globals.ThisWorkbook.Worksheets("Mayor Contable").Cells(1, 1).Select
                ' With no flag set, the user is sent back to Mayor Contable and seguir is cleared.
                seguir = False
                Exit Sub
            Else
                seguir = True
                Exit Sub
            End If
        End While

    End Sub

End Module
