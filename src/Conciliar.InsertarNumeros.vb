' Fills helper columns on the "Conciliados" sheet and then sorts that sheet so that rows with
' equal amounts end up next to each other. InsertarNumeros writes an amount to J, its integer part
' to K and its repeat count to L for every data row. OrdenarDatos then sorts A:N using J and K as
' its first keys. Both routines run their body at most once, and only while the module-level flag
' seguir is True.
Imports Microsoft.Office.Interop.Excel
Partial Module Conciliar
    Public Sub InsertarNumeros()
        While seguir = True

            Dim celdas As Range
            Dim hoja As Worksheet

            Globals.ThisWorkbook.Activate()

            celdas = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            hoja = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)


            For i = 2 To totalfilas
                ' The amount comes from G, or from H when G is 0. An empty G cell also compares
                ' equal to 0, so H is used in that case too.
                If celdas(i, 7).Value = 0 Then
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    celdas(i, 10).Value = celdas(i, 8).Value
                    ' Int rounds down, so a value of -3.5 gives -4 rather than -3.
                    celdas(i, 11).Value = Int(celdas(i, 8).Value)
                Else
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    celdas(i, 10).Value = celdas(i, 7).Value
                    celdas(i, 11).Value = Int(celdas(i, 7).Value)
                End If
            Next

            If ValorTolerancia > 0 Then
                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    ' L holds how many rows in J share this row's amount. For example, if 150.75
                    ' appears twice, both of those rows get 2.
                    celdas(i, 12).Value = formula.CountIf(hoja.Range(celdas(2, 10), celdas(totalfilas, 10)), celdas(i, 10).Value)
                Next
            Else
                For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
                    celdas(i, 12).Value = formula.CountIf(hoja.Range(celdas(2, 10), celdas(totalfilas, 10)), celdas(i, 10).Value)
                Next
            End If

            Exit While
        End While
    End Sub



    Public Sub OrdenarDatos()
        While seguir = True
            Dim hoja As Worksheet

            Globals.ThisWorkbook.Activate()

            hoja = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            hoja.Columns("A:N").Select()
            ' Clearing the fields first stops keys from an earlier sort from being added on top of
            ' the new ones.
            hoja.Sort.SortFields.Clear()
            ' The sort keys are applied in this order: J, K, A, B, C, H, D, E. J and K come first
            ' because InsertarNumeros fills them, which places matching amounts side by side.
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("J:J"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("K:K"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("A:A"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("B:B"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("C:C"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("H:H"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("D:D"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            hoja.Sort.SortFields.Add(Key:=hoja.Columns("E:E"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            With hoja.Sort
                .SetRange(hoja.Columns("A:N"))
                ' Because of the header setting, row 1 is kept out of the sort and stays at the
                ' top.
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With
            Exit While
        End While
    End Sub


End Module
