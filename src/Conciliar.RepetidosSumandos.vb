' Prepares the "Conciliados" sheet for grouping rows whose column M is still blank.
' RepetidosSumandos writes into column O how many rows with blank M share each row's column D and
' E values. OrdenarSumandos then sorts columns A to O so rows with equal M, D, E and H keys sit
' next to each other. Both run only while the shared flags seguir and parametro8 are True.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Sub RepetidosSumandos()
        ' The Do While works as a guarded single pass. If either flag is False nothing runs;
        ' otherwise Exit Do leaves after one pass.
        Do While seguir = True And parametro8 = True
            Globals.ThisWorkbook.Activate()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("O1").Value = "REPETIDOS"
            ' totalfilas is the largest last-used row across columns A to I, each found with
            ' End(xlUp) from the sheet's bottom row. For example, if A ends at row 40 and C at row
            ' 45, the result is 45.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            ' Row 1 is the header. If every column is empty, totalfilas is 1 and the loop does
            ' nothing.
            For i = 2 To totalfilas
                ' Counts rows 2..totalfilas whose D and E equal this row's and whose M is blank. A
                ' row with blank M counts itself, so a lone one gets 1, while a row with M filled
                ' can get 0.
                celdas(i, 15).Value = formula.CountIfs(hoja.Range(celdas(2, 4), celdas(totalfilas, 4)), celdas(i, 4).Value,
                                        hoja.Range(celdas(2, 5), celdas(totalfilas, 5)), celdas(i, 5).Value,
                                        hoja.Range(celdas(2, 13), celdas(totalfilas, 13)), "")
            Next
            Exit Do
        Loop
    End Sub

    Sub OrdenarSumandos()
        Do While seguir = True And parametro8 = True
            Globals.ThisWorkbook.Activate()
            Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            hoja.Columns("A:O").Select()
            hoja.Sort.SortFields.Clear()
            ' M is the first key, so sorting on it splits filled and blank M rows before D, E, H,
            ' A, B and C break ties.
            hoja.Sort.SortFields.Add(hoja.Columns("M:M"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(hoja.Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            With hoja.Sort
                .SetRange(hoja.Columns("A:O"))
                ' With xlYes, row 1 and its O1 label stay on top instead of being sorted as data.
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit Do
        Loop
    End Sub

End Module
