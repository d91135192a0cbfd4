' Pairs rows of the Conciliados worksheet where one row's column G amount matches another row's
' column H amount, and marks each pair in columns M and N. Verificar runs a fixed sequence of rule
' passes, each switched on by one of the flags parametro1 to parametro7. Each pass first looks for
' amounts that agree to two decimals, then, when ValorTolerancia is positive, for amounts within
' that tolerance. Passes differ in which of columns A, D and E must also agree. Every pass skips
' rows that already have a label in column M, so earlier passes claim rows first and a row joins
' at most one pair per run.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' Only reads the flags parametro1 to parametro7, ValorTolerancia and seguir. It writes the
    ''' shared variables totalfilas, i, j, valorCelda1, valorCelda2, ReferenciaCelda1,
    ''' ReferenciaCelda2, ValorRepetido, filaInicio and filaFinal, so after the call they hold
    ''' whatever the last enabled pass left in them. Its only visible output is on the sheet: a
    ''' status text in column M, a cross-link in column N and a fill on both cells of every matched
    ''' row.
    ''' </summary>
    Sub Verificar()
        ' The body ends with an unconditional Exit Do, so it runs once when seguir is True and not
        ' at all otherwise. In practice seguir is an on/off switch, not a repeat condition.
        Do While seguir = True
            ' Buscar la fila de inicio.
            Globals.ThisWorkbook.Activate()
            ' Inside this With, .Item(row, column) uses 1-based numbers: 1 is A, 4 is D, 5 is E, 7
            ' is G, 8 is H, 9 is I, 10 is J, 12 is L, 13 is M and 14 is N. The With target is
            ' fixed here, so the later Activate calls do not change which cells are read or
            ' written.
            With CType(Globals.ThisWorkbook.Worksheets("Conciliados").Cells, Excel.Range)
                ' Refers to the same sheet as the With target. It is used only to build the
                ' two-cell M:N range of a matched row, so both cells get their fill in one
                ' assignment.
                Dim hojaVerificar As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
                Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                ' Each End(xlUp) starts at the sheet's last row and jumps up to the last non-empty
                ' cell of one column, A through I. All nine row numbers go to formula.Max, and its
                ' result bounds every i loop and the exact-pass j loops. A column that is empty,
                ' or holds only a first-row entry, gives row 1. Every i loop starts at 2, so row 1
                ' is never paired, and nothing is scanned when totalfilas is below 2.
                totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

                ' Verificar filas: Interes debito y credito iguales, tomar la referencia y fechas
                If parametro1 = True Then
                    ' Activate only brings Conciliados to the front. Reads and writes below go
                    ' through the With reference whichever sheet is active.
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        ' Row i supplies the amount from column G. It also supplies its own
                        ' relative address, without dollar signs (for example G5), which is used
                        ' for the cross-links written on a match.
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The candidate scan starts column L rows above row i and runs forward. An
                        ' empty L counts as 0, so the scan then starts at row i itself. For
                        ' example, i = 7 with L = 3 starts at row 4. The upper bound totalfilas is
                        ' taken once, when the loop begins.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            ' A start at row 1 or below is not a data row, so the Else branch
                            ' moves it up instead of reading it.
                            If j > 1 Then
                                ' Column J bounds the scan. The loop keeps testing only while row
                                ' i's G amount is at least row j's J value, and the Else branch
                                ' leaves at the first row where J is larger. For example, with G =
                                ' 500 and J values 100, 300 and 700 on rows 2 to 4, rows 2 and 3
                                ' are tested and the scan stops at row 4.
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    ' Row j supplies the opposing amount from column H and the
                                    ' address of that H cell. That address becomes the link target
                                    ' shown on row i.
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES"
                                        ' Column N of row i first gets row i's own G address.
                                        ' Hyperlinks.Add with TextToDisplay then replaces the
                                        ' shown text, so the cell ends up showing and linking to
                                        ' row j's H cell. An empty Address with a SubAddress makes
                                        ' this a link inside the workbook.
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' Each rule fills its M:N cells with its own palette
                                        ' index, so the fill shows which rule made the pair. A
                                        ' rule's exact and tolerance variants share one index and
                                        ' differ only in the label text.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 43
                                        ' Row j gets the same label, and its N cell links back to
                                        ' row i's G cell. Following the link from either row of a
                                        ' pair leads to the other row's amount.
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 43
                                        ' Once row i is paired, its scan stops and the outer loop
                                        ' moves on. Because both M cells are now filled, neither
                                        ' row can be taken again in this run.
                                        Exit For
                                    End If
                                Else
                                    ' Leaving here, not skipping, means no candidate past the
                                    ' first row whose J exceeds the G amount is ever tested for
                                    ' row i.
                                    Exit For
                                End If
                            Else
                                ' Setting j to 1 lets Next advance it to 2, the first data row.
                                ' For example, i = 3 with L = 5 gives a start of -2, which becomes
                                ' row 2 after this step. This can happen only on the first
                                ' iteration, because j only grows afterwards.
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro1 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the first rule runs after the exact search has
                        ' claimed its pairs. Rows that matched exactly are therefore already
                        ' labeled and are skipped here.
                        For i = 2 To totalfilas
                            ' Rows labeled by any earlier search are skipped outright. The M test
                            ' is repeated for row j's side inside the condition.
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' Unlike the exact search, this window is centred on row i,
                                ' reaches twice column L on each side and has no column J cut-off.
                                ' For example, i = 10 with L = 3 gives ValorRepetido = 6 and rows
                                ' 4 to 16.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                ' Only the start is clamped to the first data row. For example, i
                                ' = 3 with L = 4 would start at -5 and becomes row 2.
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                ' filaFinal is not clamped to totalfilas, so the window can read
                                ' rows past the data. Rows below the last filled cell of column A
                                ' fail the non-empty A test, so they never match.
                                For j = filaInicio To filaFinal
                                    ' valorCelda2 and ReferenciaCelda2 are overwritten for every
                                    ' row in the window. After a match they keep row j's values
                                    ' only because Exit For follows straight away.
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' The rounded difference is taken as an absolute value, so
                                    ' either amount may be the larger. With ValorTolerancia =
                                    ' 0.50, G = 100.30 against H = 100.00 gives 0.30 and passes,
                                    ' while H = 99.70 gives 0.60 and fails. The other terms are as
                                    ' in the exact search. Testing M against Nothing accepts an
                                    ' empty cell, just as the vbNullString test does.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' The suffix CON TOLERANCIA on the label is the only mark
                                        ' that separates a tolerant pair from an exact one,
                                        ' because both use the same fill.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        ' As in the exact search, the display text given to
                                        ' Hyperlinks.Add replaces the G address written just
                                        ' before, so row i shows row j's H address.
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 43
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 43
                                        ' The first qualifying row from the top of the window
                                        ' wins, even when a later row in the window has a smaller
                                        ' difference.
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia
                'Parámetro2
                If parametro2 = True Then
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        ' The second rule has the same scan shape as the first. Column A now only
                        ' has to be non-empty on both rows, not equal, so pairs whose A values
                        ' differ can match as long as D and E agree. Rows claimed by the first
                        ' rule are skipped through the M test.
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The start row, the clamp to row 2 and the column J cut-off use the same
                        ' arithmetic as the first rule's exact search.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS Y REFERENCIAS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' This rule's fill index is shared by its tolerance search
                                        ' further down.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 35
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS Y REFERENCIAS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 35
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                ' Same clamp as the first rule: a start at row 1 or below moves to
                                ' row 2 on the next step.
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro2 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the second rule uses the same centred window of
                        ' twice column L. It runs only when the flag is on and ValorTolerancia is
                        ' positive.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' For example, i = 5 with L = 1 gives ValorRepetido = 2 and rows 3
                                ' to 7. With L empty the window is row i alone, which the
                                ' differing-I test rejects, so no pair forms.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' Same terms as the second rule's exact test, except that the
                                    ' absolute rounded difference may be up to ValorTolerancia.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' The label suffix marks the tolerant match; the fill
                                        ' matches the exact pairs of this rule.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 35
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, CODIGOS Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 35
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia
                'Parámetro3
                If parametro3 = True Then
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The scan bounds follow the first rule: start L rows above row i, clamped
                        ' to row 2, stopped by the column J cut-off.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)

                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' Labels are written only when E agrees. Rows matched here
                                        ' can have different D values, which the label leaves out
                                        ' by naming only amounts and references.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y REFERENCIAS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' This rule's fill index differs from the first two, so a
                                        ' pair made here stands apart from pairs made by the
                                        ' stricter rules.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 36
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y REFERENCIAS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 36
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro3 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the third rule skips every row already labeled
                        ' by the first three rules' exact and tolerance searches.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' The window again reaches twice column L on each side of row i,
                                ' with only the start clamped.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' Same relaxed column set as the third rule's exact test, with
                                    ' the amount test widened to ValorTolerancia.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 36
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 36
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia
                'Parámetro4
                If parametro4 = True Then
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        ' The fourth rule mirrors the third with column D instead of E. D must be
                        ' equal and non-empty on both rows, A must be non-empty, and E is not
                        ' compared at all.
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The scan bounds and clamp follow the first rule's exact search.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)

                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y CODIGOS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' The fourth rule's own fill index, shared with its
                                        ' tolerance search.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 44
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y CODIGOS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 44
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro4 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the fourth rule, using the same centred window
                        ' and first-from-top choice as the earlier tolerance searches.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' Doubling L sets the window half-width. L = 0 or empty collapses
                                ' the window to row i, which cannot pair with itself.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' D equality and non-empty D and A, with the absolute rounded
                                    ' difference up to ValorTolerancia.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y CODIGOS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 44
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y CODIGOS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 44
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia
                'Parámetro5
                If parametro5 = True Then
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        ' The fifth rule matches on amount and column A alone. A must be equal and
                        ' non-empty on both rows, and D and E are not read in the test.
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The scan bounds and clamp follow the first rule's exact search.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' The label names amounts and dates. The only column
                                        ' compared besides the amounts here is A.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y FECHAS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' The fifth rule's fill index marks pairs that agree only
                                        ' on amount and column A.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 37
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y FECHAS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 37
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro5 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the fifth rule, reaching rows that the exact
                        ' search's column J cut-off stopped before.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' The same doubled-L window. For example, i = 20 with L = 2 covers
                                ' rows 16 to 24.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' A must be equal and non-empty on both rows, and the amounts
                                    ' must lie within ValorTolerancia after rounding.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES Y FECHAS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 37
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES Y FECHAS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 37
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia
                'Parámetro6
                If parametro6 = True Then
                    ' Hojas de ingresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    'busca el cruce y salir
                    For i = 2 To totalfilas
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The scan bounds and clamp follow the first rule's exact search.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' Any pair of rows that agree on amount qualifies here.
                                        ' The first candidate from the top of the scan wins,
                                        ' whatever its D, E or A content.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' The sixth rule's fill index sets these loosest pairs
                                        ' apart.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 3
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 3
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro6 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The tolerance search for the sixth rule runs only after every other
                        ' enabled rule before it has claimed rows.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' The same doubled-L window, clamped only at the start.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' Only the amount tolerance, differing I, non-empty A, empty M
                                    ' and row j's zero G are required.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 3
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 3
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Verificar filas: Interes debito y credito iguales, tomar la referencia y fechas
                If parametro7 = True Then
                    ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    ' The seventh rule runs two exact searches, one on E and A and one on D and A.
                    ' With the sixth rule also on, it can only pair rows the sixth rule left open,
                    ' since its tests are a subset of those that rule already tried.
                    For i = 2 To totalfilas
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The scan bounds and clamp follow the first rule's exact search.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' Requires equal and non-empty E and A on both rows, on
                                        ' top of the amount, differing I, empty M and row j's zero
                                        ' G. M is tested against Nothing here, which accepts an
                                        ' empty cell like the vbNullString test.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y REFERENCIAS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        ' Both searches of the seventh rule share one fill index,
                                        ' so only the label text tells which pair of columns
                                        ' agreed.
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 40
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y REFERENCIAS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 40
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' The second exact search of the seventh rule uses D instead of E. It runs
                    ' before either tolerance search, so exact D and A matches are claimed before
                    ' any tolerant E and A match.
                    For i = 2 To totalfilas
                        valorCelda1 = .Item(i, 7).Value
                        ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                        ' The same start row, clamp and column J cut-off as the first exact search
                        ' of this rule.
                        For j = i - (.Item(i, 12).Value) To totalfilas
                            If j > 1 Then
                                If valorCelda1 >= .Item(j, 10).Value Then
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    'Valida datos iguales de debitos y creditos segun parámetro entre hojas
                                    'Condiciales todos parámetros1
                                    If Math.Round((valorCelda1 - valorCelda2), 2) = 0 And .Item(i, 13).Value = vbNullString And .Item(j, 13).Value = vbNullString And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' Reached when D and A agree and are non-empty on both
                                        ' rows, with the same amount, I, M and zero-G terms.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y CODIGOS IGUALES"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 40
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y CODIGOS IGUALES"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 40
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                j = 1
                            End If
                        Next
                    Next
                    ' Buscar las iguales con tolerancia
                    If parametro7 = True And ValorTolerancia > 0 Then
                        ' Hojas de egresos buscando coincidencias si el parámetro es verdadero
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                        ' The first tolerance search of the seventh rule, for E and A. It skips
                        ' rows labeled by either exact search above.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' The same doubled-L window around row i, with only the start
                                ' clamped.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' E and A must agree and be non-empty, with the absolute
                                    ' rounded difference up to ValorTolerancia.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 5).Value) = Convert.ToString(.Item(j, 5).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 5).Value <> vbNullString And .Item(j, 5).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 40
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y REFERENCIAS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 40
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        ' The second tolerance search of the seventh rule, for D and A. It sees
                        ' only rows still unlabeled after the three searches before it.
                        For i = 2 To totalfilas
                            If .Item(i, 13).Value = Nothing Then
                                valorCelda1 = .Item(i, 7).Value
                                ReferenciaCelda1 = .Item(i, 7).Address(False, False)
                                ' The window is rebuilt from column L for each row, as in the
                                ' other tolerance searches.
                                ValorRepetido = .Item(i, 12).Value * 2
                                filaInicio = i - ValorRepetido
                                filaFinal = i + ValorRepetido
                                If filaInicio < 2 Then
                                    filaInicio = 2
                                End If
                                For j = filaInicio To filaFinal
                                    valorCelda2 = .Item(j, 8).Value
                                    ReferenciaCelda2 = .Item(j, 8).Address(False, False)
                                    ' D and A must agree and be non-empty, with the amounts within
                                    ' ValorTolerancia.
                                    If Math.Abs(Math.Round((valorCelda1 - valorCelda2), 2)) <= ValorTolerancia And .Item(i, 13).Value = Nothing And .Item(j, 13).Value = Nothing And Convert.ToString(.Item(i, 9).Value) <> Convert.ToString(.Item(j, 9).Value) And Convert.ToString(.Item(i, 4).Value) = Convert.ToString(.Item(j, 4).Value) And .Item(i, 1).Value = .Item(j, 1).Value And .Item(i, 4).Value <> vbNullString And .Item(j, 4).Value <> vbNullString And .Item(i, 1).Value <> vbNullString And .Item(j, 1).Value <> vbNullString And .Item(j, 7).Value = 0 Then
                                        ' The label names dates and codes with the tolerance
                                        ' suffix, which separates these pairs from the E and A
                                        ' pairs sharing the same fill.
                                        .Item(i, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y CODIGOS IGUALES, CON TOLERANCIA"
                                        .Item(i, 14).Value = ReferenciaCelda1
                                        .Item(i, 14).Hyperlinks.Add(Anchor:=.Item(i, 14), Address:="", SubAddress:=ReferenciaCelda2, TextToDisplay:=ReferenciaCelda2)
                                        hojaVerificar.Range(.Item(i, 13), .Item(i, 14)).Interior.ColorIndex = 40
                                        .Item(j, 13).Value = "CONCILIADO POR IMPORTES, FECHAS Y CODIGOS IGUALES, CON TOLERANCIA"
                                        .Item(j, 14).Value = ReferenciaCelda1
                                        .Item(j, 14).Hyperlinks.Add(Anchor:=.Item(j, 14), Address:="", SubAddress:=ReferenciaCelda1, TextToDisplay:=ReferenciaCelda1)
                                        hojaVerificar.Range(.Item(j, 13), .Item(j, 14)).Interior.ColorIndex = 40
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
                ' Leaves the Do after one run through all enabled rules. The loop never repeats,
                ' even though seguir is not changed in this method.
                Exit Do
            End With
        Loop
    End Sub
End Module
