Imports ClosedXML.Excel

''' <summary>
''' Preparar libro (Limpiar libro, Limpiar hoja, Eliminar filas vacías) and Reporte.
''' </summary>
Public Class PrepararTests

    ''' <summary>
    ''' Adds the three result sheets, each with a value in A1 and A3, so that a clean has rows both
    ''' at and below the header to remove; it is passed as the setup callback to NuevoLibro.
    ''' </summary>
    Private Shared Sub HojasDeResultado(libro As XLWorkbook)
        For Each nombre In {"Conciliados", "No Conciliados", "Reporte"}
            libro.AddWorksheet(nombre).Cell("A1").Value = "RESULTADO"
            libro.Worksheet(nombre).Cell("A3").Value = 1
        Next
    End Sub

    <Fact>
    Public Sub LimpiarLibroLeavesTheInputSheetsWithTheirHeadersOnly()
        Dim ruta = NuevoLibro(ConciliarTests.Mayor, ConciliarTests.Extracto, AddressOf HojasDeResultado)

        Ejecutar(ruta, "Extracto Bancario", "ButtonLimpiar")

        Using libro = Abrir(ruta)
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
            For Each hoja In libro.Worksheets
                Assert.Equal(1, hoja.LastRowUsed().RowNumber())
                Assert.Equal("SALDO", hoja.Cell("I1").GetString())
            Next
            Assert.True(libro.Worksheet("Mayor Contable").TabActive)
        End Using
    End Sub

    <Theory>
    <InlineData("Extracto Bancario", 1)>
    <InlineData("Reporte", 0)>
    Public Sub LimpiarHojaClearsTheActiveSheetBelowItsHeaderAndAllOfTheReport(hoja As String, filasQueQuedan As Integer)
        Dim ruta = NuevoLibro(ConciliarTests.Mayor, ConciliarTests.Extracto, AddressOf HojasDeResultado)

        Ejecutar(ruta, hoja, "ButtonLimpiarHoja")

        Using libro = Abrir(ruta)
            ' LastRowUsed gives Nothing for a sheet with no used cells, so If maps that case to 0.
            Assert.Equal(filasQueQuedan, If(libro.Worksheet(hoja).LastRowUsed()?.RowNumber(), 0))
            ' The sheet that was not active keeps its header plus one row per movement.
            Assert.Equal(ConciliarTests.Mayor.Length + 1, libro.Worksheet("Mayor Contable").LastRowUsed().RowNumber())
        End Using
    End Sub

    ''' <summary>Rows 1 and 4 have an amount; 2 (blank, blank), 3 (0, 0) and 5 (0, blank) have none.
    ''' With the AutoFilter, rows 2 and 4 start hidden.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub EliminarFilasVaciasRemovesRowsWithNoAmountAndFillsBlanksWithZero(conFiltro As Boolean)
        ' The fourth and fifth arguments are the two amount columns; the expected rows below show
        ' blank amounts coming back as 0.
        Dim mayor = {Movimiento("2026-11-02", 1, "R", 150.5, Nothing, 10), Movimiento("2026-11-03", 2, "R", Nothing, Nothing, 20),
                     Movimiento("2026-11-04", 3, "R", 0, 0, 30), Movimiento("2026-11-05", 4, "R", Nothing, 80, 40),
                     Movimiento("2026-11-06", 5, "R", 0, Nothing, 50)}
        Dim ruta = NuevoLibro(mayor, {},
            Sub(l)
                If Not conFiltro Then Return
                ' The filter range A1:I6 spans the header plus the five movements.
                l.Worksheet("Mayor Contable").Range("A1:I6").SetAutoFilter()
                ' Sheet rows 3 and 5 hold movements 2 and 4, so one hidden row has no amount and
                ' the other must survive.
                l.Worksheet("Mayor Contable").Row(3).Hide()
                l.Worksheet("Mayor Contable").Row(5).Hide()
            End Sub)

        Ejecutar(ruta, "Mayor Contable", "ButtonEliminarFilas")

        Using libro = Abrir(ruta)
            ' Only movements 1 and 4 remain, with their blank amounts now 0.
            Assert.Equal({"1 10 150.5 0", "4 40 0 80"}, Filas(libro, "Mayor Contable"))
            ' After the deletion, sheet row 3 holds movement 4, which started hidden, so the
            ' filter must be off and the row shown again.
            Assert.False(libro.Worksheet("Mayor Contable").AutoFilter.IsEnabled)
            Assert.False(libro.Worksheet("Mayor Contable").Row(3).IsHidden)
        End Using
    End Sub

    ''' <summary>Limpiar libro without the statement sheet, Eliminar filas vacías over an amount
    ''' typed as text.</summary>
    <Theory>
    <InlineData("ButtonLimpiar")>
    <InlineData("ButtonEliminarFilas")>
    Public Sub AFailedCleanStillTurnsExcelBackOn(boton As String)
        Dim ruta = NuevoLibro(ConciliarTests.Mayor, {},
            Sub(l)
                l.Worksheet("Extracto Bancario").Delete()
                l.Worksheet("Mayor Contable").Cell("G3").Value = "1.234,56"
            End Sub)

        ' Any exception type is accepted; only the application state afterwards is checked.
        Assert.ThrowsAny(Of Exception)(Sub() Ejecutar(ruta, "Mayor Contable", boton))

        ' Even after the failure, screen updating, events and alerts must be on again and
        ' calculation back to automatic.
        Dim aplicacion = Conciliar_Banco.Globals.ThisWorkbook.Application
        Assert.True(aplicacion.ScreenUpdating AndAlso aplicacion.EnableEvents AndAlso aplicacion.DisplayAlerts)
        Assert.Equal(Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic, aplicacion.Calculation)
    End Sub

    <Fact>
    Public Sub ReporteHoldsTheBalancesAndTheRowsLeftOver()
        ' The balances and leftover rows asserted below follow from these settings together with
        ' the ConciliarTests data.
        Ajustes("0.50", 1, 2, 9)
        Dim ruta = NuevoLibro(ConciliarTests.Mayor, ConciliarTests.Extracto)

        ' Conciliar runs first, then Reporte, in that order.
        Ejecutar(ruta, Nothing, "ButtonConciliar", "ButtonReporte")

        Using libro = Abrir(ruta)
            Assert.Equal("Reporte", Hojas(libro).Last())
            Dim reporte = libro.Worksheet("Reporte")
            Assert.Equal("REPORTE DE CONCILIACIÓN BANCARIA", reporte.Cell("A1").GetString())
            ' Labels go in F3 to F10, with F8 left blank between the balance block and the totals.
            Assert.Equal({"Sumas", "Saldo según Banco", "Saldo según Empresa", "Saldo según Registros", "Diferencias", "", "Total Banco", "Total Empresa"},
                         Enumerable.Range(3, 8).Select(Function(f) reporte.Cell(f, "F").GetString()))
            Assert.Equal({12.0, 543.0, 522.0, 522.25}, Enumerable.Range(3, 4).Select(Function(f) reporte.Cell(f, "G").GetDouble()))
            ' The value in G5 is written as a number, not as a formula.
            Assert.False(reporte.Cell("G5").HasFormula)
            Assert.Equal("FECHA", reporte.Cell("A12").GetString())
            ' Rows 13 and 14 list one unmatched statement row and one unmatched ledger row, read
            ' from columns D, I, G and H in that order.
            Assert.Equal({"600 EXTRACTO 12.00 0.00", "500 MAYOR 0.00 33.00"}, Enumerable.Range(13, 2).Select(
                Function(f) String.Join(" ", "DIGH".Select(Function(c) reporte.Cell(f, c.ToString()).GetFormattedString()))))
        End Using
    End Sub

    <Fact>
    Public Sub ReporteWithoutNoConciliadosTakesTheErrorPathAndLeavesNoReport()
        ' Conciliar is not run, so Reporte finds no No Conciliados sheet, while a Reporte sheet is
        ' already present.
        Dim ruta = NuevoLibro(ConciliarTests.Mayor, ConciliarTests.Extracto, Sub(l) l.AddWorksheet("Reporte"))

        ' The run must return exactly one element.
        Assert.Single(Ejecutar(ruta, Nothing, "ButtonReporte"))

        Using libro = Abrir(ruta)
            ' The Reporte sheet that was already there is gone too, leaving only the input sheets.
            Assert.Equal({"Mayor Contable", "Extracto Bancario"}, Hojas(libro))
        End Using
    End Sub

End Class
