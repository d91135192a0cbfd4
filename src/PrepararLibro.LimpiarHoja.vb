' Clears data from the workbook's active Excel sheet, with wrapper routines that set the shared
' seguir flag and call FiltrosFilas first. Each While loop ends in Exit While, so its body runs at
' most once, and only while seguir is True. LimpiezaHoja never sets seguir itself, so it relies on
' a caller such as LimpiarHoja to set it.
Imports Microsoft.Office.Interop.Excel

Partial Module PrepararLibro
    Public Sub EliminarFilasVacias()
        seguir = True
        While seguir = True
            FiltrosFilas()
            EliminarFilas()
            FiltrosFilas()
            Exit While
        End While
    End Sub
    Public Sub LimpiezaHoja()
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.ActiveSheet.Activate()
            If Globals.ThisWorkbook.ActiveSheet.Name <> "Reporte" Then
                Globals.ThisWorkbook.Activate()
                Globals.ThisWorkbook.ActiveSheet.Activate()
                ' The last filled row is the highest row reached by jumping up from the sheet's
                ' bottom row in columns A to H. For example, data ending at row 10 in A and at row
                ' 25 in C gives 25.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                ' A result of 1 means nothing below row 1 was found in A to H, so nothing is
                ' cleared.
                If totalfilas > 1 Then
                    ' Clearing starts at row 2, which keeps row 1, and runs to the sheet's last
                    ' row and column, removing values and formatting.
                    Globals.ThisWorkbook.ActiveSheet.Range(Globals.ThisWorkbook.ActiveSheet.Cells(2, 1), Globals.ThisWorkbook.ActiveSheet.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                End If
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
            Else
                ' On the sheet named Reporte, every cell is cleared, row 1 included.
                Globals.ThisWorkbook.ActiveSheet.Range(Globals.ThisWorkbook.ActiveSheet.Cells(1, 1), Globals.ThisWorkbook.ActiveSheet.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                Globals.ThisWorkbook.ActiveSheet.Activate()
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select()
            End If
            Exit While
        End While
    End Sub
    Public Sub LimpiarHoja()
        ' Setting seguir here lets the guarded loop in LimpiezaHoja run.
        seguir = True
        While seguir = True
            FiltrosFilas()
            LimpiezaHoja()
            Exit While
        End While
    End Sub


End Module
