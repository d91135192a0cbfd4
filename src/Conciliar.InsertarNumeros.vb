Imports Microsoft.Office.Interop.Excel
Partial Module Conciliar
    ''' <summary>
    ''' Fills J with each row's amount, K with its whole part and L with how often that amount
    ''' occurs. The While runs at most once and only when seguir is True.
    ''' </summary>
    Public Sub InsertarNumeros()
10020:    While seguir = True

            Dim rgd As Range
            Dim wshd As Worksheet

            Globals.ThisWorkbook.Activate()

            rgd = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            wshd = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()

            ' Takes the deepest last-used row of columns A to I, because any of them may run
            ' longest. A sheet with only the header gives 1, so the loops below do nothing.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)


10060:       For i = 2 To totalfilas
10070:            If rgd(i, 7).Value = 0 Then
                    ' The amount comes from G, or from H when G is zero. Int rounds down, so 12.7
                    ' gives 12 and -12.3 gives -13.
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
10080:               rgd(i, 10).Value = rgd(i, 8).Value
10090:               rgd(i, 11).Value = Int(rgd(i, 8).Value)
                Else
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
10100:               rgd(i, 10).Value = rgd(i, 7).Value
10110:               rgd(i, 11).Value = Int(rgd(i, 7).Value)
10120:          End If
10150:     Next

10160:     If ValorTolerancia > 0 Then
10170:         For i = 2 To totalfilas
                    ' L counts the rows in J2:J(totalfilas) with the same amount. 1 means the
                    ' amount is unique; 3 means two other rows share it.
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
10180:               rgd(i, 12).Value = formula.CountIf(wshd.Range(rgd(2, 10), rgd(totalfilas, 10)), rgd(i, 10).Value)
10260:         Next
10270:     Else
10280:         For i = 2 To totalfilas
                    Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
10290:              rgd(i, 12).Value = formula.CountIf(wshd.Range(rgd(2, 10), rgd(totalfilas, 10)), rgd(i, 10).Value)
10370:         Next
10380:     End If

10390:     Exit While
10400: End While
    End Sub



    ''' <summary>
    ''' Sorts A:N by the J and K columns that InsertarNumeros fills, then by A, B, C, H, D, E. The
    ''' header row stays in place.
    ''' </summary>
    Public Sub OrdenarDatos()
        While seguir = True
            Dim wshd As Worksheet

            Globals.ThisWorkbook.Activate()

            wshd = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            wshd.Columns("A:N").Select()
            ' Sort fields stay on the worksheet between calls, so clearing them stops old keys
            ' from coming first.
            wshd.Sort.SortFields.Clear()
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("J:J"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("K:K"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("A:A"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("B:B"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("C:C"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("H:H"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("D:D"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            wshd.Sort.SortFields.Add(Key:=wshd.Columns("E:E"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
            With wshd.Sort
                .SetRange(wshd.Columns("A:N"))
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
