Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar


#Region "lote"



    ''' <summary>
    ''' Marks in yellow runs of at least two rows whose column 10 amounts match within
    ''' ValorTolerancia and have no column 13 mark. It makes one pass for column 7, then one for
    ''' column 8.
    ''' </summary>
    Public Sub PorVerificarDuplicados()
        ' Runs at most once because of the Exit While at the end. The loop only acts as a guard on
        ' seguir.
        While seguir

            Globals.ThisWorkbook.Activate()

            Dim rangoconciliados As Excel.Range
            rangoconciliados = Globals.ThisWorkbook.Worksheets("Conciliados").Cells

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

            ' The last row is the lowest filled cell in any of columns A to I, so a short column
            ' does not cut the scan.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)


            Dim contador As Long
            Dim contador2 As Long
            Dim contadorbusqueda As Long

            For i = 2 To totalfilas


                valorCelda1 = rangoconciliados(i, 10).Value 'Se selecciona el primer valor del conjunto de celdas encargado de realizar las comparaciones entre la distancia de las celdas repetidas


                'Se captura el numero de repeticones verificadas mediante los buscarv realizados anteriormente
                ValorRepetido = rangoconciliados(i, 12).Value

                contador = 0
                contador2 = 0

                ' The scan starts ValorRepetido rows above i, so earlier copies of the same amount
                ' are counted too.
                For j = i - ValorRepetido To totalfilas

                    If j > 1 Then
                        ' The difference is rounded to cents before the comparison. For example,
                        ' 100.004 against 100.00 gives 0.00, which matches a tolerance of 0.
                        If formula.Round(Math.Abs(rangoconciliados(j, 10).Value - valorCelda1), 2) <= ValorTolerancia Then

                            ' An empty column 13 means the row has not been used yet, so only
                            ' those rows count in contador.
                            If rangoconciliados(j, 13).Value = vbNullString Then
                                contador += 1
                            End If

                            'Se suman todas las coincidencias con diferencia menor o igual a la tolerancia
                            contador2 += 1

                        Else
                            'Se revisan los valores de las celdas, se toman los anteriores y si estos son mayores a la primera celda no hace falta seguir explorando, ya que el rango esta ordenado
                            If rangoconciliados(j, 10).Value > valorCelda1 Then
                                ' Column 10 must be sorted ascending. Once a larger, non-matching
                                ' amount is reached, no later row can match.
                                Exit For
                            End If
                        End If

                    Else
                        ' Row 1 is the header. Setting j to 1 lets Next resume at row 2.
                        j = 1

                    End If

                Next

                'descubre si el sumando es o no una suma

                'contador2 representa todas las posibles coincidencias con diferencia menor a la tolerancia
                'contador representa las coincidencias no utilizadas

                If contador >= 2 And contador = contador2 Then

                    ' The run is the matched rows, which end just above the row j that stopped the
                    ' scan. For example, j = 8 and contador = 3 colours rows 5 to 7.
                    contadorbusqueda = j - 1

                    For j = j - contador To contadorbusqueda

                        'Las coicidencias se marcan en amarillo
                        If rangoconciliados(j, 7).Value <> 0 Then
                            ' Zero amounts are never coloured. ColorIndex 6 is yellow in the
                            ' default palette.
                            rangoconciliados(j, 7).Interior.ColorIndex = 6
                        End If
                    Next
                    ' Moves i to the last matched row, so Next starts a new run after them.
                    i = contadorbusqueda
                Else

                    'Si no se encontro ninguna combinacion se pasa a la siguiente celda y se vuelve a inicializar al valor de j aumentado
                    i = j - 1

                End If

            Next


            ' Repeats the same scan, this time marking column 8.
            For i = 2 To totalfilas


                valorCelda1 = rangoconciliados(i, 10).Value 'Se selecciona el primer valor del conjunto de celdas encargado de realizar las comparaciones entre la distancia de las celdas repetidas


                'Se captura el numero de repeticones verificadas mediante los buscarv realizados anteriormente
                ValorRepetido = rangoconciliados(i, 12).Value

                contador = 0
                contador2 = 0

                For j = i - ValorRepetido To totalfilas

                    If j > 1 Then
                        If formula.Round(Math.Abs(rangoconciliados(j, 10).Value - valorCelda1), 2) <= ValorTolerancia Then

                            If rangoconciliados(j, 13).Value = vbNullString Then
                                contador += 1
                            End If

                            'Se suman todas las coincidencias con diferencia menor o igual a la tolerancia
                            contador2 += 1
                        Else
                            'Se revisan los valores de las celdas, se toman los anteriores y si estos son mayores a la primera celda no hace falta seguir explorando, ya que el rango esta ordenado
                            If rangoconciliados(j, 10).Value > valorCelda1 Then
                                Exit For
                            End If
                        End If

                    Else
                        j = 1
                    End If


                Next

                'descubre si el sumando es o no una suma

                'contador2 representa todas las posibles coincidencias con diferencia menor a la tolerancia
                'contador representa las coincidencias no utilizadas

                If contador >= 2 And contador = contador2 Then

                    contadorbusqueda = j - 1

                    For j = j - contador To contadorbusqueda

                        'Las coicidencias se marcan en amarillo
                        If rangoconciliados(j, 8).Value <> 0 Then
                            rangoconciliados(j, 8).Interior.ColorIndex = 6
                        End If
                    Next
                    i = contadorbusqueda
                Else

                    'Si no se encontro ninguna combinacion se pasa a la siguiente celda y se vuelve a inicializar al valor de j aumentado
                    i = j - 1
                End If

            Next

            Exit While

        End While


    End Sub
    Public Sub Sumando()
        ' The sum checks run only when both seguir and parametro8 are set. The order matters:
        ' repeats, sort, verify, final sort.
        While seguir And parametro8

            RepetidosSumandos() 'Repetidos Suma Bmetodo
            OrdenarSumandos()
            VerificarSumandos()
            OrdenarSumandoFinal()
            Exit While
        End While

    End Sub
#End Region


End Module
