Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' Removes the result sheets of an earlier run, so that this run can build them again.
    ''' </summary>
    Public Sub Inicio()
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Call Excepciones.EliminarHoja("Conciliados")
            Call Excepciones.EliminarHoja("No Conciliados")
            Call Excepciones.EliminarHoja("Reporte")
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Removes any AutoFilter from both input sheets, so that every row is read.
    ''' </summary>
    Public Sub AutoFiltro()
        While seguir = True
            Globals.ThisWorkbook.Worksheets("Mayor Contable").AutoFilterMode = False
            Globals.ThisWorkbook.Worksheets("Extracto Bancario").AutoFilterMode = False
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Counts this run for the trial: Ejecucion goes up by one and is saved.
    ''' </summary>
    Public Sub Prueba()
        While seguir = True
            My.Settings.Ejecucion += 1
            My.Settings.Save()
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Cleans the bank statement in place: rows with no amount go and blank amounts become 0, so
    ''' matching never pairs empty rows.
    ''' </summary>
    Public Sub FormatoExtracto()
        While seguir = True
            Globals.ThisWorkbook.Worksheets("Extracto Bancario").Activate()
            Call PrepararLibro.EliminarFilas()
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Cleans the ledger in place, as FormatoExtracto does the statement.
    ''' </summary>
    Public Sub FormatoMayor()
        While seguir = True
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Activate()
            Call PrepararLibro.EliminarFilas()
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' With criterion 10 and a tolerance, L of "Conciliados" gets for each row how many rows have
    ''' a J amount within ValorTolerancia of its own: the window that the tolerance passes of
    ''' Verificar scan around the row.
    ''' </summary>
    Public Sub DuplicadosConTolerancia()
        While seguir = True And parametro10 = True And ValorTolerancia > 0
            Globals.ThisWorkbook.Activate()
            Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Dim celdas As Excel.Range = hoja.Cells
            hoja.Activate()
            totalfilas = hoja.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            For i = 2 To totalfilas
                celdas(i, 12).Value = formula.CountIfs(hoja.Range(celdas(2, 10), celdas(totalfilas, 10)), ">=" & (celdas(i, 10).Value - ValorTolerancia),
                                                       hoja.Range(celdas(2, 10), celdas(totalfilas, 10)), "<=" & (celdas(i, 10).Value + ValorTolerancia))
            Next
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Gives both result sheets a bold header row and shows G:H with two decimals.
    ''' </summary>
    Public Sub Formato()
        While seguir = True
            For Each nombre In {"Conciliados", "No Conciliados"}
                Globals.ThisWorkbook.Worksheets(nombre).Rows(1).Font.Bold = True
                Globals.ThisWorkbook.Worksheets(nombre).Columns("G:H").NumberFormat = "#,##0.00"
            Next
            Exit While
        End While
    End Sub

End Module
