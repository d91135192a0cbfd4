Imports Excel = Microsoft.Office.Interop.Excel

Module Reporte

    ''' <summary>
    ''' Builds the sheet "Reporte" at the end of the workbook from "No Conciliados": a title, the
    ''' figures of the totals block that Totalizar wrote under the data (labels in F, amounts in G
    ''' and H, as values), then the rows left unpaired with their header. Without "No Conciliados"
    ''' the first line fails and the button's error path runs.
    ''' </summary>
    Public Sub ReporteConciliacion()
        seguir = True
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Dim origen As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")
            ' A report of an earlier run is replaced.
            Call Excepciones.SiHayErrorReporte()
            origen.Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Reporte"
            Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Reporte")
            hoja.Cells.Clear()
            hoja.Cells(1, 1).Value = "REPORTE DE CONCILIACIÓN BANCARIA"
            ' Column I holds MAYOR or EXTRACTO on every data row and nothing in the totals block,
            ' so its last row is the last data row; the block takes the eight rows after the next.
            totalfilas = origen.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row
            For i = 2 To 9
                hoja.Cells(i + 1, 6).Value = origen.Cells(totalfilas + i, 6).Value
                hoja.Cells(i + 1, 7).Value = origen.Cells(totalfilas + i, 7).Value
                hoja.Cells(i + 1, 8).Value = origen.Cells(totalfilas + i, 8).Value
            Next
            origen.Range(origen.Cells(1, 1), origen.Cells(totalfilas, 9)).Copy()
            hoja.Activate()
            hoja.Cells(12, 1).Select()
            hoja.Paste()
            Globals.ThisWorkbook.Application.CutCopyMode = 0
            hoja.Rows(1).Font.Bold = True
            hoja.Rows(12).Font.Bold = True
            hoja.Range("G:H").NumberFormat = "#,##0.00"
            hoja.Cells(1, 1).Select()
            Exit While
        End While
    End Sub

End Module
