' Labels groups of rows on the "Conciliados" sheet whose EXTRACTO and MAYOR amounts balance, and
' re-sorts that sheet in a separate routine. VerificarSumandosConFecha reads the count in column O
' at a group's first row as the group's length. It sums column G or H over that group according to
' the EXTRACTO/MAYOR tag in column I, and writes a label and a random fill into column M when the
' two totals agree. It runs up to four passes: an exact match, an exact match with G and H
' swapped, then both again within ValorTolerancia when that is positive. Both routines depend on
' shared values such as seguir, parametro9, the counters and the formula object.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Conciliar_Banco.Variables

Partial Module Conciliar
    Public Sub VerificarSumandosConFecha()

        Dim Hoja2 As Excel.Worksheet

        Dim NFilas As Long

        ' The body always ends in Exit Do, so it runs at most once. If seguir is False on entry,
        ' nothing runs, and if parametro9 is False the loop is left before the sheet is touched.
        Do Until seguir = False

            If parametro9 = False Then
                Exit Do
            End If
            Globals.ThisWorkbook.Activate()

            ' Indexing this range as celdas(r, c) gives the cell at sheet row r, column c. Column 7
            ' is G, 8 is H, 9 is I, 13 is M and 15 is O.
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Hoja2 = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

            ' totalfilas is the last row with a value in column G, found by jumping up from the
            ' sheet's bottom row. It bounds every pass.
            totalfilas = Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            Dim saldo As Double
            Dim saldoMayor As Double
            Dim abono As Double

            ' NFilas is the first row below the last filled M cell, so rows labelled by earlier
            ' steps are not looked at again. It is computed once before all passes, because each
            ' pass fills M and a recount would move the start past groups the later passes still
            ' need.
            NFilas = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1
            For i = NFilas To totalfilas
                ValorRepetido = celdas(i, 15).Value
                If ValorRepetido >= 2 Then
                    ' Both branches leave this loop on its first iteration, so its body runs once
                    ' per group whatever j is.
                    For j = i To i + ValorRepetido - 1
                        saldo = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", Hoja2.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                        saldoMayor = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", Hoja2.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                        ' Rounding the difference to two decimals absorbs floating-point residue,
                        ' so 0.1 + 0.2 against 0.3 counts as equal. Both totals must be positive,
                        ' so a group with one side missing or zero is not labelled.
                        If Math.Round(Math.Abs(saldo - saldoMayor), 2) = 0 And saldo > 0 And saldoMayor > 0 Then
                            Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL POR REFERENCIAS, CODIGOS Y FECHAS IGUALES"
                            ' ColorIndex takes 1 to 56, so each labelled group gets a random
                            ' palette colour, and neighbouring groups can draw the same one.
                            Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            ' VB.NET lets the body change the For counter, and Next then adds 1,
                            ' landing on the row after the group. The mismatch branch does the
                            ' same, so an unmatched group is skipped whole instead of being
                            ' rescanned from its second row.
                            i = i + ValorRepetido - 1
                            Exit For
                        Else
                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                    Next
                End If
            Next

            ' The first pass may have labelled a group below unlabelled ones, so this pass starts where
            ' it did and passes over the groups that already have a label in M.
            For i = NFilas To totalfilas
                ValorRepetido = celdas(i, 15).Value
                If ValorRepetido >= 2 And celdas(i, 13).Value = vbNullString Then
                    For j = i To i + ValorRepetido - 1
                        ' This pass swaps the columns: EXTRACTO rows are summed from H and MAYOR
                        ' rows from G, which catches groups whose amounts sit on the opposite
                        ' sides.
                        abono = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", Hoja2.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                        saldoMayor = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", Hoja2.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                        If Math.Round(Math.Abs(abono - saldoMayor), 2) = 0 And abono > 0 And saldoMayor > 0 Then
                            ' This text differs from the first pass's label by a comma after
                            ' CODIGOS.
                            Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES"
                            Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                            i = i + ValorRepetido - 1
                            Exit For
                        Else
                            i = i + ValorRepetido - 1
                            Exit For
                        End If
                    Next
                End If
            Next


            ' With ValorTolerancia at zero these passes would only repeat the exact tests, so they
            ' run just for a positive tolerance.
            If ValorTolerancia > 0 Then

                Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

                ' The passes above write only to column M, so this recount of column G gives the
                ' same bound as before.
                totalfilas = Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row


                For i = NFilas To totalfilas
                    ValorRepetido = celdas(i, 15).Value
                    If ValorRepetido >= 2 And celdas(i, 13).Value = vbNullString Then
                        For j = i To i + ValorRepetido - 1
                            saldo = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", Hoja2.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                            saldoMayor = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", Hoja2.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                            ' Both sides must exceed the tolerance, so a group whose totals are
                            ' both below it cannot match through the tolerance alone. With
                            ' ValorTolerancia = 1, saldo 100.40 against saldoMayor 99.80 differs
                            ' by 0.60 and is labelled, while 100.40 against 98.90 differs by 1.50
                            ' and is not.
                            If saldo > ValorTolerancia And saldoMayor > ValorTolerancia Then
                                If Math.Round(Math.Abs(saldo - saldoMayor), 2) <= ValorTolerancia And saldo > 0 And saldoMayor > 0 Then
                                    Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL POR REFERENCIAS, CODIGOS Y FECHAS IGUALES, CON TOLERANCIA"
                                    Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
                                    i = i + ValorRepetido - 1
                                    Exit For
                                Else
                                    i = i + ValorRepetido - 1
                                    Exit For
                                End If
                            Else
                                ' A group that fails the size test is still skipped whole.
                                i = i + ValorRepetido - 1
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' This is the crossed-column form of the previous pass, and it only reaches groups
                ' still blank in M after that pass.
                For i = NFilas To totalfilas
                    ValorRepetido = celdas(i, 15).Value
                    If ValorRepetido >= 2 And celdas(i, 13).Value = vbNullString Then
                        For j = i To i + ValorRepetido - 1
                            abono = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "EXTRACTO", Hoja2.Range(celdas(i, 8), celdas(i + ValorRepetido - 1, 8)))
                            saldoMayor = formula.SumIf(Hoja2.Range(celdas(i, 9), celdas(i + ValorRepetido - 1, 9)), "MAYOR", Hoja2.Range(celdas(i, 7), celdas(i + ValorRepetido - 1, 7)))
                            If abono > ValorTolerancia And saldoMayor > ValorTolerancia Then
                                If Math.Round(Math.Abs(abono - saldoMayor), 2) <= ValorTolerancia And abono > 0 And saldoMayor > 0 Then
                                    Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES, CON TOLERANCIA"
                                    Hoja2.Range(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.ColorIndex = formula.RandBetween(1, 56)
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
                        Next
                    End If
                Next
            End If

            Exit Do
        Loop

    End Sub

    ''' <summary>
    ''' Sorts columns A to O of "Conciliados" in place, under the same seguir guard and run-once
    ''' loop as above.
    ''' </summary>
    Public Sub OrdenarSumandoFinalConFecha()
        Dim Hoja2 As Excel.Worksheet

        Do Until seguir = False

            Globals.ThisWorkbook.Activate()

            Hoja2 = Globals.ThisWorkbook.Worksheets("Conciliados")


            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            Hoja2.Columns("A:O").Select()
            ' The sheet's Sort object keeps fields from earlier sorts, so clearing them first
            ' stops the new keys being added after stale ones.
            Hoja2.Sort.SortFields.Clear()
            ' Keys apply in the order they are added: J decides first, then K, A, B, C, H, D and E
            ' break ties in turn, all ascending.
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("J:J"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("K:K"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("A:A"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("B:B"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("C:C"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("H:H"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("D:D"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)
            Hoja2.Sort.SortFields.Add(Key:=Hoja2.Columns("E:E"), Order:=Excel.XlSortOrder.xlAscending, DataOption:=Excel.XlSortDataOption.xlSortNormal)

            With Hoja2.Sort
                .SetRange(Hoja2.Columns("A:O"))
                ' xlYes keeps row 1 as a header that does not move with the sort.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With

            ' Exit Do makes the sort run once per call.
            Exit Do
        Loop

    End Sub


End Module
