' Runs a bank reconciliation in one guarded pass. ConciliadorBanco saves the workbook, runs the
' sheet and header checks, then does parameter setup and a test step. Only if the module-level
' flag seguir is still True does it show the progress form, hide Excel and call the formatting,
' copying, duplicate-matching, summing and sorting steps in a fixed order. Each While seguir =
' True loop here exits on its first pass, so it acts as a run-once-if-true guard.
' QuitarOrdenarNoRegularizados and Mensaje also run only while seguir holds.
Imports Microsoft.Office.Tools.Excel.Extensions

Partial Module Conciliar

    ''' <summary>
    ''' Clears the sort keys on "Conciliados" (columns A:K) and "No Conciliados" (columns A:I)
    ''' without reordering rows, then leaves each sheet at A1. Each sheet is activated first because
    ''' Select works only on the active sheet.
    ''' </summary>
    Public Sub QuitarOrdenarNoRegularizados()
        While seguir = True
            Call Globals.ThisWorkbook.Activate()
            Dim Ws As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Dim Ws2 As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            Ws.Columns("A:K").Select()


            Ws.Sort.SortFields.Clear()
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Cells(1, 1).Select


            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()
            Ws2.Columns("A:I").Select()


            Ws2.Sort.SortFields.Clear()
            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()
            Globals.ThisWorkbook.Worksheets("No Conciliados").Cells(1, 1).Select

            ' Leaving on the first pass means this body runs at most once, and only when seguir is
            ' True.
            Exit Sub
        End While
    End Sub


    Public Sub Mensaje()
        While seguir = True
            Call Globals.ThisWorkbook.Activate()
            MsgBox("Proceso Terminado.", MsgBoxStyle.OkOnly, "Conciliar Banco")
            Call Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
            Exit Sub
        End While
    End Sub
    Public Sub ConciliadorBanco()

        ' The Using block disposes the progress form when the routine ends, whichever path is
        ' taken through it.
        Using Proceso As Proceso = New Proceso
            seguir = True
            Call Globals.ThisWorkbook.Activate()
            While seguir = True

                Call Globals.ThisWorkbook.Activate()
                Call Globals.ThisWorkbook.Save()

                '-------------------------------
                'Verificar Excepciones y Errores
                '-------------------------------

                Call Excepciones.FaltaHojas()
                Call Excepciones.FaltaEncabezados()

                ' seguir was set True just before the checks, so this branch is skipped only if
                ' one of those checks cleared it. The second test below catches a clear made
                ' during setup.
                If seguir = True Then
                    '*************************
                    'Consultar Datos en Tablas
                    'Asignar Valores Parámetro
                    'Fórmulas para Consultas
                    '*************************

                    Call Valor_Parametros()
                    Call Parametros()
                    Call Inicio()

                    Call AutoFiltro()

                    Globals.ThisWorkbook.Activate()
                    Globals.ThisWorkbook.Save()

                    Call Prueba()


                    '****************************
                    'Comienza la Barra de Progreso
                    '****************************

                    If seguir = True Then

                        ' The progress form is shown before Excel is hidden and is closed only
                        ' after every step below has finished.
                        Proceso.Show()

                        '*************************
                        'Ocultar la aplicación
                        'Comienza a deshacer cambios
                        'y hacer cambios.
                        '*************************

                        Globals.ThisWorkbook.Application.Visible = False

                        Call FormatoExtracto()
                        Call FormatoMayor()

                        Call CopiarHoja()

                        Call VerificarDatosDuplicados()

                        Call InsertarNumeros()
                        Call OrdenarDatos()

                        Call DuplicadosConTolerancia()


                        '*************************
                        'Para hacer el mismo proceso
                        'para los registros extractos
                        'Verificar si en el extracto hay 
                        'registros sin clasificar.
                        '*************************

                        Call Verificar()

                        Globals.ThisWorkbook.Activate()
                        Globals.ThisWorkbook.Save()

                        Call SumandoConFecha()

                        Call Sumando()

                        Call PorVerificarDuplicados()

                        Call CopiarNoConciliados()

                        Call OrdenarNoRegularizados()

                        Globals.ThisWorkbook.Activate()
                        Globals.ThisWorkbook.Save()

                        ' Calculation is automatic only around Totalizar and Formato, so formulas
                        ' recompute for those two steps, then it goes back to manual.
                        Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic

                        Call Totalizar()


                        Call Formato()

                        Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

                        Call QuitarOrdenarNoRegularizados()

                        '*************************
                        'Ocultar la barra de progreso
                        '*************************


                        Proceso.Hide()

                        Proceso.Close()

                        Call Globals.ThisWorkbook.Activate()
                        Globals.ThisWorkbook.Save()
                        '*************************
                        'Terminar: Volver a ver la aplicación
                        '*************************

                        Globals.ThisWorkbook.Application.Visible = True

                        '*************************
                        'Mensaje sobre el término del proceso.
                        '*************************

                        Call Mensaje()

                    End If

                End If
                ' Ends the outer loop after one pass whatever seguir holds, so each call runs the
                ' reconciliation once.
                Exit While
            End While
        End Using

    End Sub
End Module
