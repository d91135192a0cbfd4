' Builds a "No Conciliados" worksheet from the rows of "Conciliados" whose column M is blank, then
' sorts it and trims columns from both sheets, through Excel interop. OrdenarNoRegularizados needs
' the sheet that CopiarNoConciliados creates, so it must run second. Both routines act only while
' seguir is True and completo is False, and each Do loop exits after its first pass.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Public Sub CopiarNoConciliados()
        Do While seguir = True And completo = False
            Globals.ThisWorkbook.Activate()
            Dim conciliados As Excel.Worksheet
            conciliados = Globals.ThisWorkbook.Worksheets("Conciliados")
            Dim celdas As Excel.Range
            Dim noConciliados As Excel.Worksheet
            celdas = Globals.ThisWorkbook.Application.Cells
            ' The data height is the lowest filled row across columns A to O, each found by
            ' jumping up from the sheet's bottom row. For example, if A ends at row 120 and M at
            ' row 95, totalfilas is 120 and the block is A1:O120.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("L" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("N" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("O" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Conciliados").Copy(After:=Globals.ThisWorkbook.Sheets(Globals.ThisWorkbook.Worksheets.Count))
            ' The rename expects that no sheet is already called No Conciliados.
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "No Conciliados"
            noConciliados = Globals.ThisWorkbook.Worksheets("No Conciliados")
            ' Clear wipes both values and formats, so the copied sheet starts empty and only the
            ' paste below fills it.
            noConciliados.Cells.Clear()
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            ' The "=" criterion on field 13 shows only rows whose column M is empty, while the
            ' header row stays visible.
            conciliados.Range(celdas(1, 1), celdas(totalfilas, 15)).AutoFilter(13, "=", Excel.XlAutoFilterOperator.xlAnd)
            ' Copying a filtered range takes only the visible rows, so the header and blank-M rows
            ' land at A1 with no gaps.
            conciliados.Range(celdas(1, 1), celdas(totalfilas, 15)).Copy()
            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()
            Globals.ThisWorkbook.Worksheets("No Conciliados").Cells(1, 1).Select()
            Globals.ThisWorkbook.Worksheets("No Conciliados").Paste()
            ' Clearing field 13's criterion first shows every row again, and the argumentless call
            ' then removes the filter from Conciliados.
            conciliados.Columns("A:N").AutoFilter(Field:=13)
            conciliados.Columns("A:N").AutoFilter()
            Exit Do
        Loop
    End Sub

    Public Sub OrdenarNoRegularizados()
        Do While seguir = True And completo = False
            Globals.ThisWorkbook.Activate()

            Dim conciliados As Excel.Worksheet
            Dim noConciliados As Excel.Worksheet
            conciliados = Globals.ThisWorkbook.Worksheets("Conciliados")
            noConciliados = Globals.ThisWorkbook.Worksheets("No Conciliados")
            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()
            noConciliados.Columns("A:O").Select()
            ' Without this, keys from an earlier sort on this sheet would stay in the list ahead
            ' of the new ones.
            noConciliados.Sort.SortFields.Clear()
            ' Priority follows the order of the adds: J, A, I, B, C, H, D, then E, all ascending.
            ' The other columns only move with their rows.
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("J:J"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("I:I"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("C:C"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("H:H"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("D:D"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            noConciliados.Sort.SortFields.Add(noConciliados.Columns("E:E"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
            With noConciliados.Sort
                .SetRange(noConciliados.Columns("A:O"))
                .Header = Excel.XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Excel.XlSortMethod.xlPinYin
                .Apply()
            End With
            conciliados.Columns("J:L").Delete()
            conciliados.Columns("L").Delete()
            ' Column J goes only after the sort has used it as the first key, leaving No
            ' Conciliados with columns A to I.
            noConciliados.Columns("J:O").Delete()
            Exit Do
        Loop
    End Sub
End Module
