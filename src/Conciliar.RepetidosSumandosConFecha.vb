' Two routines work on the "Conciliados" sheet and run only while the module-level flags seguir
' and parametro9 are both True. RepetidosSumandosConFecha writes into column O, under the header
' "REPETIDOS", how many rows share a row's values in columns D, E and A while their column M is
' blank. OrdenarSumandosConFecha sorts columns A through O so that rows with equal keys sit next
' to each other. Neither routine calls the other.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Sub RepetidosSumandosConFecha()
        ' The While ends with Exit While, so it acts as an If: the body runs at most once, and
        ' only when both flags are True.
        While seguir = True And parametro9 = True
            Globals.ThisWorkbook.Activate()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("O1").Value = "REPETIDOS"
            ' The row count is the largest last-filled row over columns A to I, so no trailing row
            ' is dropped when some columns end early. For example, if A ends at row 10 and C ends
            ' at row 14, rows 2 to 14 are processed.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                    Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            For i = 2 To totalfilas
                ' The count covers rows 2 to totalfilas that match this row in D, E and A and
                ' whose M cell is blank (the "" criterion). A row with blank M counts itself, so 1
                ' means unique and 2 or more means repeated. A row with M filled can get 0.
                celdas(i, 15).value = formula.CountIfs(hoja.Range(celdas(2, 4), celdas(totalfilas, 4)), celdas(i, 4).Value, hoja.Range(celdas(2, 5), celdas(totalfilas, 5)), celdas(i, 5).Value, hoja.Range(celdas(2, 1), celdas(totalfilas, 1)), celdas(i, 1).Value, hoja.Range(celdas(2, 13), celdas(totalfilas, 13)), "")
            Next
            Exit While
        End While

    End Sub

    Sub OrdenarSumandosConFecha()

        While seguir = True And parametro9 = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            'Ordeno todo por ID y Moneda
            Globals.ThisWorkbook.Worksheets("Conciliados").Columns("A:O").Select
            ' Column M is the first key, so rows are grouped by M before D, E, A, H, B and C
            ' decide the order. Excel puts blank M cells last in an ascending sort.
            With Globals.ThisWorkbook.Worksheets("Conciliados").Sort
                .SortFields.Clear()
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("M:M"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                .SortFields.Add(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                ' Column O is included in the range, so each REPETIDOS count moves with its row.
                ' Header = xlYes keeps row 1 in place.
                .SetRange(Globals.ThisWorkbook.Worksheets("Conciliados").Columns("A:O"))
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit While
        End While

    End Sub
End Module
