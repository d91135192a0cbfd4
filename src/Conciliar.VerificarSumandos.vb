' Marks groups of rows on the "Conciliados" sheet whose amounts balance between rows tagged
' EXTRACTO and rows tagged MAYOR in column I, then re-sorts the sheet. VerificarSumandos walks the
' unlabelled tail of the sheet group by group, taking column O at a group's first row as the group
' size. When the two tagged sums agree, it writes a label and a random fill colour into column M.
' It runs two exact passes, one per pairing of columns G and H, and two more that accept a small
' difference when ValorTolerancia is positive. OrdenarSumandoFinal sorts columns A to O
' afterwards, SumandoConFecha chains four dated steps in a fixed order, and all three run only
' while the module-level flag seguir holds.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

#Region "Sumas"

    ''' <summary>
    ''' Runs as a single guarded pass: the While only gates on seguir and parametro8 and always
    ''' leaves through Exit While. The code relies on the rows of one group being contiguous and on
    ''' column O of each group's first row holding that group's row count.
    ''' </summary>
    Public Sub VerificarSumandos()
        While seguir And parametro8
            Globals.ThisWorkbook.Activate()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

            Dim sumadebitosextracto As Double
            Dim sumadebitosnegativo As Double

            ' totalfilas is the last non-empty row of column G, and InicioSumandos is the row
            ' after the last filled cell of column M, so rows at or above the last label are not
            ' revisited. Each For bound is fixed when its loop starts.
            totalfilas = Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            Dim InicioSumandos As Long = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1

            For i = InicioSumandos To totalfilas
                ValorRepetido = celdas(i, 15).value
                ' Single rows, with a count below 2, are stepped over one at a time and never
                ' labelled.
                If ValorRepetido >= 2 Then
                    ' The j loop never advances, because both branches leave after one pass. It
                    ' acts as one evaluation of the whole block from row i to row i +
                    ' ValorRepetido - 1.
                    For j = i To i + ValorRepetido - 1
                        sumadebitosextracto = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", ws.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                        sumadebitosnegativo = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", ws.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))

                        ' A match needs the difference to round to zero at two decimals and both
                        ' sums to be positive, so a group with one side empty or zero is never
                        ' labelled. Example: sums of 150.004 and 150.00 differ by 0.004, which
                        ' rounds to 0 and matches.
                        If Math.Round(Math.Abs(sumadebitosextracto - sumadebitosnegativo), 2) = 0 And (sumadebitosextracto > 0 And sumadebitosnegativo > 0) Then

                            ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = ("PARCIAL POR REFERENCIAS Y CODIGOS IGUALES")
                            ' Gives the matched group a random index from Excel's 56-entry colour
                            ' palette, applied to all of its M cells.
                            ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            ' Moving i to the group's last row lets Next step to the row after the
                            ' group. For i = 10 and ValorRepetido = 3, the group covers rows 10 to
                            ' 12 and the next check starts at row 13.
                            i = i + ValorRepetido - 1
                            Exit For
                        Else
                            ' A group that does not balance is skipped the same way, so each group
                            ' is judged once per pass.
                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                    Next j
                End If
            Next

            ' Second exact pass with the columns swapped: EXTRACTO rows now sum column H and MAYOR
            ' rows sum column G. Column M is not checked here, so a group matched in the first
            ' pass is tested again and, if it also balances this way, gets the same label with a
            ' fresh colour.
            For i = InicioSumandos To totalfilas
                ValorRepetido = celdas(i, 15).value

                If ValorRepetido >= 2 Then
                    For j = i To i + ValorRepetido - 1
                        sumadebitosextracto = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", ws.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                        sumadebitosnegativo = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", ws.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))

                        If Math.Round(Math.Abs(sumadebitosextracto - sumadebitosnegativo), 2) = 0 And (sumadebitosextracto > 0 And sumadebitosnegativo > 0) Then

                            ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = ("PARCIAL POR REFERENCIAS Y CODIGOS IGUALES")
                            ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            i = i + ValorRepetido - 1
                            Exit For
                        Else

                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                    Next j
                End If
            Next

            'Con Tolerancia
            If ValorTolerancia > 0 Then
                Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

                ' The exact passes may have labelled groups below unlabelled ones, so the tolerance
                ' passes start where they did and pass over the groups that already have a label in M.
                totalfilas = Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row

                For i = InicioSumandos To totalfilas
                    ValorRepetido = celdas(i, 15).value
                    ' An empty M cell compares equal to vbNullString, so only groups left
                    ' unlabelled by the earlier passes are tried. Only the group's first row is
                    ' checked.
                    If ValorRepetido >= 2 And celdas(i, 13).value = vbNullString Then
                        For j = i To i + ValorRepetido - 1
                            sumadebitosextracto = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", ws.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                            sumadebitosnegativo = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", ws.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))

                            ' Both sums must exceed the tolerance itself before their difference
                            ' is weighed. Example with ValorTolerancia = 1: sums of 100.50 and
                            ' 100.00 match, with a difference of 0.5, while 0.80 and 0.30 are
                            ' rejected even though they also differ by 0.5.
                            If sumadebitosextracto > ValorTolerancia And sumadebitosnegativo > ValorTolerancia Then
                                ' Inside this branch ValorTolerancia is positive and both sums
                                ' already exceed it, so the positivity checks always hold and only
                                ' the rounded difference decides the match.
                                If Math.Round(Math.Abs(sumadebitosextracto - sumadebitosnegativo), 2) <= ValorTolerancia And (sumadebitosextracto > 0 And sumadebitosnegativo > 0) Then

                                    ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = ("PARCIAL POR REFERENCIAS Y CODIGOS IGUALES, CON TOLERANCIA")
                                    ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                                    i = i + ValorRepetido - 1
                                    Exit For
                                Else

                                    i = i + ValorRepetido - 1
                                    Exit For
                                End If
                            Else
                                ' Groups too small for the tolerance test are skipped whole, like
                                ' unmatched ones.
                                i = i + ValorRepetido - 1
                                Exit For
                            End If
                        Next j
                    End If
                Next

                ' Fourth pass: the same tolerance test with G and H swapped, as in the second
                ' exact pass. Groups labelled by the third pass are passed over through the M
                ' check.
                For i = InicioSumandos To totalfilas
                    ValorRepetido = celdas(i, 15).value

                    If ValorRepetido >= 2 And celdas(i, 13).value = vbNullString Then
                        For j = i To i + ValorRepetido - 1
                            sumadebitosextracto = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", ws.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                            sumadebitosnegativo = formula.SumIf(ws.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", ws.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))

                            If sumadebitosextracto > ValorTolerancia And sumadebitosnegativo > ValorTolerancia Then
                                If Math.Round(Math.Abs(sumadebitosextracto - sumadebitosnegativo), 2) <= ValorTolerancia And (sumadebitosextracto > 0 And sumadebitosnegativo > 0) Then

                                    ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = ("PARCIAL POR REFERENCIAS Y CODIGOS IGUALES, CON TOLERANCIA")
                                    ws.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                                    i = i + ValorRepetido - 1
                                    Exit For
                                Else
                                    i = i + ValorRepetido - 1
                                    Exit For
                                End If
                            Else
                                i = i + ValorRepetido - 1
                                Exit For
                            End If
                        Next j
                    End If
                Next
            End If

            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Sorts columns A to O, first row as header, ascending by J, K, A, B, C, H, D and E in that
    ''' priority. Like the others, it runs once while seguir holds.
    ''' </summary>
    Sub OrdenarSumandoFinal()
        While seguir
            'Definir variables
            Globals.ThisWorkbook.Activate()
            Dim ws As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")

            ' The sheet is activated first because Excel can select a range only on the active
            ' sheet.
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            ws.Columns("A:O").Select()
            ' The worksheet's Sort object keeps the keys of earlier sorts. Without clearing, the
            ' keys added below would be appended after the old ones and change the order.
            ws.Sort.SortFields.Clear()
            ws.Sort.SortFields.Add(ws.Columns("J:J"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("K:K"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("A:A"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("B:B"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("C:C"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("H:H"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("D:D"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            ws.Sort.SortFields.Add(ws.Columns("E:E"), , Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, , Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            With ws.Sort
                .SetRange(ws.Columns("A:O"))
                .Header = Microsoft.Office.Interop.Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Microsoft.Office.Interop.Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Microsoft.Office.Interop.Excel.XlSortMethod.xlPinYin
                .Apply()
            End With

            Exit While
        End While

    End Sub

    ''' <summary>
    ''' Runs the dated variant once, only when both seguir and parametro9 are true, calling its four
    ''' steps strictly in the order shown.
    ''' </summary>
    Sub SumandoConFecha()
        While seguir And parametro9

            'Eliminar repetidos
            RepetidosSumandosConFecha()

            'Organizar tabla codigos y sumandos
            OrdenarSumandosConFecha()

            'Buscar sumandos
            VerificarSumandosConFecha()
            OrdenarSumandoFinalConFecha()

            Exit While
        End While
    End Sub


#End Region

End Module
