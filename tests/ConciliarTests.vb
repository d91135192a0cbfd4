Imports ClosedXML.Excel

''' <summary>
''' Conciliar (ButtonConciliar): the whole job, then the rules it rests on.
''' </summary>
Public Class ConciliarTests

    ''' <summary>
    ''' Each ledger row has a statement partner that differs in one way. 100 has the same amount on
    ''' the crossed side. 200 has another date. 300 is 75.25 against 75. 400 is split as 60 + 40
    ''' against 100. 500 has no partner and a blank debe.
    ''' </summary>
    Friend Shared ReadOnly Mayor As Object()() = {
        Movimiento("2026-11-02", 100, "R1", 500, 0, 500),
        Movimiento("2026-11-03", 200, "R2", 0, 120, 380),
        Movimiento("2026-11-04", 300, "R3", 75.25, 0, 455.25),
        Movimiento("2026-11-06", 400, "R4", 60, 0, 515.25),
        Movimiento("2026-11-06", 400, "R4", 40, 0, 555.25),
        Movimiento("2026-11-07", 500, "R5", Nothing, 33, 522.25)}

    ''' <summary>
    ''' Row 600 exists only in the statement. Row 700 has no amount on either side, and the run must
    ''' drop it.
    ''' </summary>
    Friend Shared ReadOnly Extracto As Object()() = {
        Movimiento("2026-11-02", 100, "R1", 0, 500, 500),
        Movimiento("2026-11-05", 200, "R2", 120, 0, 380),
        Movimiento("2026-11-04", 300, "R3", 0, 75, 455),
        Movimiento("2026-11-06", 400, "R4", 0, 100, 555),
        Movimiento("2026-11-08", 600, "R6", 12, Nothing, 543),
        Movimiento("2026-11-09", 700, "R7", Nothing, Nothing, 543)}

    <Fact>
    Public Sub ConciliarPairsTheRowsAndTotalsTheRowsLeftOver()
        ' The tolerance of 0.50 covers the 0.25 gap between 75.25 and 75, and criterion 9 covers
        ' the split 400 group.
        Ajustes("0.50", 1, 2, 9)
        ' The statement's header and six rows get an AutoFilter, and the assert on
        ' AutoFilter.IsEnabled checks that the run removed it.
        Dim ruta = NuevoLibro(Mayor, Extracto, Sub(l) l.Worksheet("Extracto Bancario").Range("A1:I7").SetAutoFilter())

        ' A successful run shows exactly one message box.
        Assert.Equal({"Proceso Terminado."}, Ejecutar(ruta, Nothing, "ButtonConciliar"))

        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario", "Conciliados", "No Conciliados"}, Hojas(libro))
            Assert.False(libro.Worksheet("Extracto Bancario").AutoFilter.IsEnabled)
            Assert.Equal("CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES", Nota(libro, "MAYOR", 500))
            Assert.Equal("CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES", Nota(libro, "EXTRACTO", 500))
            ' The two 120 rows are dated 11-03 and 11-05, so the note leaves out FECHAS.
            Assert.Equal("CONCILIADO POR IMPORTES, CODIGOS Y REFERENCIAS IGUALES", Nota(libro, "EXTRACTO", 120))
            ' 75.25 − 75 = 0.25 is within the tolerance, which the note marks with CON TOLERANCIA.
            Assert.Equal("CONCILIADO POR IMPORTES, CODIGOS, REFERENCIAS Y FECHAS IGUALES, CON TOLERANCIA", Nota(libro, "MAYOR", 75.25))
            For Each importe In {60, 40}
                ' The ledger's 60 and 40 add up to the statement's 100, so all three rows carry
                ' the same partial note.
                Assert.Equal("PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES", Nota(libro, "MAYOR", importe))
            Next
            Assert.Equal("PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES", Nota(libro, "EXTRACTO", 100))

            ' Each row of a pair links to its partner's amount cell, and the note is coloured.
            Dim conciliados = libro.Worksheet("Conciliados")
            ' The ledger's 500 is a debe (G) and the statement's is a haber (H), so each row is
            ' found by the column it uses.
            Dim libroMayor = conciliados.RowsUsed().First(Function(r) r.Cell("I").GetString() = "MAYOR" AndAlso r.Cell("G").Value = 500.0)
            Dim libroBanco = conciliados.RowsUsed().First(Function(r) r.Cell("I").GetString() = "EXTRACTO" AndAlso r.Cell("H").Value = 500.0)
            ' Column K shows the partner's amount cell as text, and its hyperlink points to that
            ' cell.
            Assert.Equal("H" & libroBanco.RowNumber(), libroMayor.Cell("K").GetString())
            Assert.EndsWith("H" & libroBanco.RowNumber(), libroMayor.Cell("K").GetHyperlink().InternalAddress)
            Assert.EndsWith("G" & libroMayor.RowNumber(), libroBanco.Cell("K").GetHyperlink().InternalAddress)
            ' The J cell's fill is compared as an indexed colour, with the same +7 offset that
            ' relleno removes further down.
            Assert.Equal(43 + 7, libroMayor.Cell("J").Style.Fill.BackgroundColor.Indexed)

            ' Unpaired rows, with blank amounts read as 0 and the empty statement row gone.
            Assert.Equal({"600 EXTRACTO 12.00 0.00", "500 MAYOR 0.00 33.00"}, Filas(libro, "No Conciliados").Take(2))
            ' ToDictionary throws on a repeated key, so every label in column F must appear once.
            ' Each label maps to the cell on its right (G), and CellRight again reaches H.
            Dim totales = libro.Worksheet("No Conciliados")
            Dim etiquetas = totales.Column("F").CellsUsed().ToDictionary(Function(c) c.GetString(), Function(c) c.CellRight())
            ' Sumas carries the leftover statement debe of 12 in G and the leftover ledger haber
            ' of 33 in H.
            Assert.Equal(12.0, etiquetas("Sumas").GetDouble())
            Assert.Equal(33.0, etiquetas("Sumas").CellRight().GetDouble())
            ' 543 is the statement's last saldo. The expected 522 equals 543 + 12 − 33.
            Assert.Equal(543.0, etiquetas("Saldo según Banco").GetDouble())
            Assert.Equal(522.0, etiquetas("Saldo según Empresa").GetDouble())
            Assert.Equal(522.25, etiquetas("Saldo según Registros").GetDouble())
            ' −0.25 is 522 − 522.25. The precision argument of 6 absorbs floating-point error in
            ' that subtraction.
            Assert.Equal(-0.25, etiquetas("Diferencias").GetDouble(), 6)
            Assert.Equal(12.0, etiquetas("Total Banco").GetDouble())
            Assert.Equal(33.0, etiquetas("Total Empresa").CellRight().GetDouble())
        End Using
    End Sub

    ''' <summary>Statement rows A to H each meet a ledger row of the same amount on other fields:
    ''' A all, B código and referencia, C referencia, D código, E fecha, F none, G fecha and
    ''' referencia, H fecha and código.</summary>
    <Theory>
    <InlineData(1, "A")>
    <InlineData(2, "AB")>
    <InlineData(3, "ABCG")>
    <InlineData(4, "ABDH")>
    <InlineData(5, "AEGH")>
    <InlineData(6, "ABCDEFGH")>
    <InlineData(7, "AGH")>
    Public Sub EachCriterionPairsOnlyRowsEqualOnItsFields(criterio As Integer, esperados As String)
        ' Every ledger row is 2026-11-10, 11, "X". Statement row k keeps or changes each of those
        ' fields as the theory's summary lists.
        Dim pares = {Tuple.Create("2026-11-10", 11, "X"), Tuple.Create("2026-11-11", 11, "X"), Tuple.Create("2026-11-11", 99, "X"),
                     Tuple.Create("2026-11-11", 11, "Y"), Tuple.Create("2026-11-10", 99, "Y"), Tuple.Create("2026-11-11", 99, "Y"),
                     Tuple.Create("2026-11-10", 99, "X"), Tuple.Create("2026-11-10", 11, "Y")}
        ' Row k on both sides carries 100·(k + 1), as ledger debe against statement haber, so only
        ' fecha, código and referencia decide a pair.
        Dim mayor = pares.Select(Function(p, k) Movimiento("2026-11-10", 11, "X", 100 * (k + 1), 0, 0)).ToArray()
        Dim extracto = pares.Select(Function(p, k) Movimiento(p.Item1, p.Item2, p.Item3, 0, 100 * (k + 1), 0)).ToArray()
        Ajustes("0", criterio)
        Dim ruta = NuevoLibro(mayor, extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar")

        Using libro = Abrir(ruta)
            ' Letter k is kept when the ledger row of 100·(k + 1) got a note. Nota uses First,
            ' which throws when no row matches, so unpaired rows must still appear on Conciliados
            ' with a blank J.
            Assert.Equal(esperados, String.Concat("ABCDEFGH".Where(Function(letra, k) Nota(libro, "MAYOR", 100 * (k + 1)) <> "")))
        End Using
    End Sub

    ''' <summary>Ledger 100.00 to 100.30 and 300.00 against statement 100.40 and 300.60, with a
    ''' tolerance of 0.50: 300 is beyond it. The pass scans twice L rows around each row; criterion
    ''' 10 widens L to the rows within the tolerance, so 100.00 reaches 100.40 four rows away.</summary>
    <Theory>
    <InlineData(False, 100.2)>
    <InlineData(True, 100.0)>
    Public Sub TheTolerancePassPairsWithinTheToleranceAndNotBeyond(duplicados As Boolean, pareado As Double)
        ' The statement rows differ from the ledger in fecha, código and referencia. Only
        ' criterion 6, which pairs rows equal on no other field in the previous theory, can match
        ' them.
        Dim mayor = {100.0, 100.1, 100.2, 100.3, 300.0}.Select(Function(v) Movimiento("2026-11-10", 11, "X", v, 0, 0)).ToArray()
        Dim extracto = {100.4, 300.6}.Select(Function(v) Movimiento("2026-11-12", 12, "Y", 0, v, 0)).ToArray()
        If duplicados Then Ajustes("0.50", 6, 10) Else Ajustes("0.50", 6)
        Dim ruta = NuevoLibro(mayor, extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar")

        Using libro = Abrir(ruta)
            ' Without criterion 10 the chosen partner is 100.20, even though 100.10 and 100.30 are
            ' also within 0.50 of 100.40.
            Assert.Equal("CONCILIADO POR IMPORTES IGUALES, CON TOLERANCIA", Nota(libro, "MAYOR", pareado))
            Assert.Equal("CONCILIADO POR IMPORTES IGUALES, CON TOLERANCIA", Nota(libro, "EXTRACTO", 100.4))
            ' Exactly one of the four candidates is paired, so a statement row takes a single
            ' ledger partner.
            Assert.Equal(1, {100.0, 100.1, 100.2, 100.3}.Count(Function(v) Nota(libro, "MAYOR", v) <> ""))
            ' 300.60 − 300.00 = 0.60 exceeds the tolerance, so neither row gets a note.
            Assert.Equal("", Nota(libro, "MAYOR", 300))
            Assert.Equal("", Nota(libro, "EXTRACTO", 300.6))
        End Using
    End Sub

    ''' <summary>Group A (60 + 40 against 100, one date) and group B (70 + 35 against 105, two dates)
    ''' add up; group C (10 + 20 against 35) does not. Criterion 9 also needs one date.</summary>
    <Theory>
    <InlineData(8, "PARCIAL POR REFERENCIAS Y CODIGOS IGUALES", "AB")>
    <InlineData(9, "PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES", "A")>
    Public Sub SumsMarkAGroupWhoseTwoSidesAddUp(criterio As Integer, etiqueta As String, marcados As String)
        Dim mayor = {Movimiento("2026-11-06", 400, "R4", 60, 0, 0), Movimiento("2026-11-06", 400, "R4", 40, 0, 0),
                     Movimiento("2026-11-06", 450, "R5", 70, 0, 0), Movimiento("2026-11-07", 450, "R5", 35, 0, 0),
                     Movimiento("2026-11-06", 700, "R7", 10, 0, 0), Movimiento("2026-11-06", 700, "R7", 20, 0, 0)}
        Dim extracto = {Movimiento("2026-11-06", 400, "R4", 0, 100, 0), Movimiento("2026-11-06", 450, "R5", 0, 105, 0),
                        Movimiento("2026-11-06", 700, "R7", 0, 35, 0)}
        ' A tolerance of 0 makes group C's gap of 35 − 30 = 5 decisive.
        Ajustes("0", criterio)
        Dim ruta = NuevoLibro(mayor, extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar")

        Using libro = Abrir(ruta)
            Dim grupos = {Tuple.Create("A", 100.0, {60.0, 40.0}), Tuple.Create("B", 105.0, {70.0, 35.0}), Tuple.Create("C", 35.0, {10.0, 20.0})}
            For Each grupo In grupos
                ' Groups named in marcados expect the label. Every other group expects a blank
                ' note on the statement row and on both ledger rows.
                Dim esperada = If(marcados.Contains(grupo.Item1), etiqueta, "")
                Assert.Equal(esperada, Nota(libro, "EXTRACTO", grupo.Item2))
                Assert.All(grupo.Item3, Sub(importe) Assert.Equal(esperada, Nota(libro, "MAYOR", importe)))
            Next
        End Using
    End Sub

    ''' <summary>Two ledger rows against one statement row for each código, in this order: 100 adds
    ''' up with the sides crossed (ledger G, statement H), 200 crossed within the tolerance, 300
    ''' adds up (statement G, ledger H), 400 within the tolerance. A pass that marks a group still
    ''' leaves the next passes the unmarked groups above it.</summary>
    <Theory>
    <InlineData(8, "PARCIAL POR REFERENCIAS Y CODIGOS IGUALES", "PARCIAL POR REFERENCIAS Y CODIGOS IGUALES")>
    <InlineData(9, "PARCIAL POR REFERENCIAS, CODIGOS, Y FECHAS IGUALES", "PARCIAL POR REFERENCIAS, CODIGOS Y FECHAS IGUALES")>
    Public Sub EverySumPassReachesTheGroupsLeftAboveAMarkedOne(criterio As Integer, cruzada As String, directa As String)
        ' Código 100 is 60 + 40 debe against a haber of 100. 200 is 10 + 15 = 25 against 25.20
        ' (gap 0.20). 300 is 30 + 45 haber against a debe of 75. 400 is 20 + 35 = 55 against 55.30
        ' (gap 0.30).
        Dim mayor = {Movimiento("2026-11-10", 100, "R", 60, 0, 0), Movimiento("2026-11-10", 100, "R", 40, 0, 0),
                     Movimiento("2026-11-10", 200, "R", 10, 0, 0), Movimiento("2026-11-10", 200, "R", 15, 0, 0),
                     Movimiento("2026-11-10", 300, "R", 0, 30, 0), Movimiento("2026-11-10", 300, "R", 0, 45, 0),
                     Movimiento("2026-11-10", 400, "R", 0, 20, 0), Movimiento("2026-11-10", 400, "R", 0, 35, 0)}
        Dim extracto = {Movimiento("2026-11-10", 100, "R", 0, 100, 0), Movimiento("2026-11-10", 200, "R", 0, 25.2, 0),
                        Movimiento("2026-11-10", 300, "R", 75, 0, 0), Movimiento("2026-11-10", 400, "R", 55.3, 0, 0)}
        Ajustes("0.50", criterio)
        Dim ruta = NuevoLibro(mayor, extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar")

        Using libro = Abrir(ruta)
            ' Under criterion 9 the crossed and direct labels differ only by a comma before Y, so
            ' both are passed in.
            Dim esperadas = {cruzada, cruzada & ", CON TOLERANCIA", directa, directa & ", CON TOLERANCIA"}
            Assert.Equal(esperadas, {100.0, 25.2, 75.0, 55.3}.Select(Function(importe) Nota(libro, "EXTRACTO", importe)))
            ' Only the first ledger row of each group is checked: 60, 10, 30 and 20.
            Assert.Equal(esperadas, {60.0, 10.0, 30.0, 20.0}.Select(Function(importe) Nota(libro, "MAYOR", importe)))
        End Using
    End Sub

    ''' <summary>Ledger haber 50.00, 50.40 and 50.80, debe 60.00, 60.40 and 60.80, and the statement
    ''' pairs with each 50.80 and 60.80; 100.80 is within the tolerance of 100.40, not of 100.00.</summary>
    <Fact>
    Public Sub RepeatedAmountsAreMarked()
        ' Positive values become debe and negative values become haber. So the 50s are haber and
        ' the 60s are debe, and each 0 on the other side is never looked up.
        Dim mayor = {40.0, 40.0, -50.0, -50.4, -50.8, 60.0, 60.4, 60.8, 100.0, 100.4, 100.8, 200.0, 250.0, 250.0, 900.0}.
            Select(Function(v) Movimiento("2026-11-10", 11, "X", Math.Max(v, 0), Math.Max(-v, 0), 0)).ToArray()
        Dim extracto = {Movimiento("2026-11-10", 11, "X", 50.8, 0, 0), Movimiento("2026-11-10", 11, "X", 0, 60.8, 0), Movimiento("2026-11-10", 11, "X", 0, 250, 0)}
        Ajustes("0.50", 6)
        Dim ruta = NuevoLibro(mayor, extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar")

        Using libro = Abrir(ruta)
            ' For each ledger cell on Conciliados holding that amount, relleno gives 0 when the
            ' cell has no fill, or else the indexed colour minus 7.
            Dim relleno = Function(importe As Double) libro.Worksheet("Conciliados").RowsUsed().
                Where(Function(r) r.Cell("I").GetString() = "MAYOR").SelectMany(Function(r) {r.Cell("G"), r.Cell("H")}).
                Where(Function(c) c.Value = importe).
                Select(Function(c) If(c.Style.Fill.PatternType = XLFillPatternValues.None, 0, c.Style.Fill.BackgroundColor.Indexed - 7)).ToArray()
            ' Red: the amount repeats in its column; yellow: a run of unpaired rows within the tolerance.
            Assert.Equal({6, 6}, relleno(40))
            ' 50.80 and 60.80 are paired with the statement and stay unfilled, while their
            ' unpaired neighbours are filled.
            Assert.Equal({6, 6, 0, 6, 6, 0}, {50.0, 50.4, 50.8, 60.0, 60.4, 60.8}.SelectMany(relleno))
            ' 100.80 is unpaired too and keeps the fill, while 200 lies outside the run and stays
            ' unfilled.
            Assert.Equal({6, 6, 6, 0}, {100.0, 100.4, 100.8, 200.0}.SelectMany(relleno))
            Assert.Equal({3, 3}, relleno(250))
            ' 900 is neither repeated nor near another amount.
            Assert.Equal({0}, relleno(900))
        End Using
    End Sub

    <Fact>
    Public Sub NoCriterionTickedStopsBeforeAnySheetIsBuilt()
        Ajustes("0")
        Dim ruta = NuevoLibro(Mayor, Extracto)

        ' With no box ticked, the run stops at this message.
        Assert.Equal({"Seleccione algún parámetro."}, Ejecutar(ruta, Nothing, "ButtonConciliar"))

        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
        ' Ajustes reset the trial count to 0, and the refused run leaves it there.
        Assert.Equal(0, Conciliar_Banco.My.MySettings.Default.Ejecucion)
    End Sub

    <Fact>
    Public Sub AMissingSheetOrHeaderStopsTheRunWithItsMessage()
        Ajustes("0", 1)
        Dim sinExtracto = NuevoLibro(Mayor, Extracto, Sub(l) l.Worksheet("Extracto Bancario").Delete())
        Dim sinReferencia = NuevoLibro(Mayor, Extracto, Sub(l) l.Worksheet("Mayor Contable").Cell("E1").Clear())

        Assert.Equal({"Falta la hoja ""Extracto Bancario""."}, Ejecutar(sinExtracto, Nothing, "ButtonConciliar"))
        ' E1 of the ledger was cleared, and the message names that cell and its sheet.
        Assert.Equal({"Falta el encabezado E1 en la hoja ""Mayor Contable""."}, Ejecutar(sinReferencia, Nothing, "ButtonConciliar"))

        Using libro = Abrir(sinReferencia)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
    End Sub

    <Fact>
    Public Sub AToleranceThatIsNotANumberTakesTheErrorPathAndLeavesNoResultSheets()
        Ajustes("0", 1)
        Dim ruta = NuevoLibro(Mayor, Extracto)
        ' A run with a valid tolerance comes first. The final sheet check therefore also covers
        ' sheets that a run may have added before.
        Ejecutar(ruta, Nothing, "ButtonConciliar")
        ' Text1 changes without Save, so only the in-memory settings see "cero".
        Conciliar_Banco.My.MySettings.Default.Text1 = "cero"

        Dim mensajes = Ejecutar(ruta, Nothing, "ButtonConciliar")

        ' The expected text is whatever FormatException message Double.Parse gives for "cero" in
        ' the current culture. Assert.Single also requires that no other box appeared.
        Assert.Equal(Assert.Throws(Of FormatException)(Function() Double.Parse("cero")).Message, Assert.Single(mensajes))
        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
    End Sub

    <Fact>
    Public Sub AFechaThatIsNotADateTakesTheErrorPathAndPairsNothing()
        Ajustes("0", 1)
        ' A2 is the first ledger fecha.
        Dim ruta = NuevoLibro(Mayor, Extracto, Sub(l) l.Worksheet("Mayor Contable").Cell("A2").Value = "pendiente")

        Dim mensajes = Ejecutar(ruta, Nothing, "ButtonConciliar")

        Assert.Equal(Assert.Throws(Of InvalidCastException)(Function() CDate("pendiente")).Message, Assert.Single(mensajes))
        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
    End Sub

    <Fact>
    Public Sub ASecondRunReplacesTheSheetsOfTheFirst()
        Ajustes("0", 1)
        Dim ruta = NuevoLibro(Mayor, Extracto)

        Ejecutar(ruta, Nothing, "ButtonConciliar", "ButtonReporte", "ButtonConciliar")

        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario", "Conciliados", "No Conciliados"}, Hojas(libro))
            ' Criterion 1 pairs only the two 500 rows, so 2 CONCILIADO rows shows the second run
            ' did not add to the first's sheets.
            Assert.Equal(2, Filas(libro, "Conciliados").Where(Function(f) f.Contains("CONCILIADO")).Count())
        End Using
    End Sub

    <Fact>
    Public Sub PastTheTrialCountTheRunIsRefusedAndTheResultSheetsRemoved()
        Ajustes("0", 1)
        Dim ruta = NuevoLibro(Mayor, Extracto)

        ' Ajustes reset the count, and Conciliar is then pressed three times with a report in
        ' between.
        Dim mensajes = Ejecutar(ruta, Nothing, "ButtonConciliar", "ButtonReporte", "ButtonConciliar", "ButtonConciliar")

        Assert.Equal(3, mensajes.Count)
        ' The third message box is the refusal, and afterwards the result sheets from the earlier
        ' runs are gone.
        Assert.StartsWith("Terminó su periodo de prueba.", mensajes(2))
        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
    End Sub

End Class
