' Marks repeated entries in columns G and H of the "Conciliados" sheet with fill color index 3,
' looking only at rows 2 through the last used row. One pass sizes the range from columns A–I,
' then scans G and then H, counting each cell's value against the whole column span. Zero values
' are never marked.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar


    Public Sub VerificarDatosDuplicados()

        ' The body runs at most once, because it ends in Exit Sub. If seguir is not True on entry,
        ' nothing is checked.
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            With CType(Globals.ThisWorkbook.Worksheets("Conciliados").Cells, Excel.Range)
                totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
                Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                For i = 2 To totalfilas
                    ' A count above one means the value appears elsewhere in G2:G(totalfilas), so
                    ' every copy is marked, including the first.
                    If formula.CountIf(Globals.ThisWorkbook.Worksheets("Conciliados").Range(.Item(2, 7), .Item(totalfilas, 7)), .Item(i, 7).Value) > 1 Then
                        ' Zeros are skipped even when repeated. Blank cells also compare as zero,
                        ' so they stay unmarked.
                        If .Item(i, 7).Value <> 0 Then
                            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                            .Item(i, 7).Interior.ColorIndex = 3
                        End If
                    End If
                Next
                Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                ' This pass repeats the same check on column H, using the same row limit.
                For i = 2 To totalfilas
                    If formula.CountIf(Globals.ThisWorkbook.Worksheets("Conciliados").Range(.Item(2, 8), .Item(totalfilas, 8)), .Item(i, 8).Value) > 1 Then
                        If .Item(i, 8).Value <> 0 Then
                            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                            .Item(i, 8).Interior.ColorIndex = 3
                        End If
                    End If
                Next
            End With
            Exit Sub
        End While

    End Sub
End Module
