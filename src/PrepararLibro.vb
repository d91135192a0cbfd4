' Cleans up the active sheet of the workbook in place. The sheet's name decides which columns are
' unhidden and stripped of hyperlinks, and which columns are used to find the last used row. Each
' of the three passes then works from the bottom up to row 2: first it deletes every row whose
' columns G and H both hold nothing or zero, then it writes 0 into blank G cells, then into blank
' H cells. The last used row is measured again before each pass, because the delete pass can
' shrink the sheet. The sheet named Reporte only gets its selection moved to A1, and nothing runs
' at all unless the shared flag seguir is True; totalfilas, i and seleccion are shared variables
' declared outside this module.
Imports Microsoft.Office.Interop.Excel

Partial Module PrepararLibro
    ''' <summary>
    ''' Works only on whichever sheet is active when it is called, so the caller must activate the
    ''' target sheet first. It takes no arguments and returns nothing, and every branch ends with
    ''' cell A1 of that sheet selected.
    ''' </summary>
    Public Sub EliminarFilas()
        ' These late-bound holders each take the column range of one branch. Each is used for the
        ' hyperlink and unhide steps and then set to Nothing, so no branch keeps a reference to
        ' the range afterward.
        Dim hiddencolumns4 As Object
        Dim hiddencolumns3 As Object
        Dim hiddencolumns2 As Object
        Dim hiddencolumns1 As Object
        ' The body runs at most once, because every branch falls through to Exit Sub, so the loop
        ' acts only as a guard. When seguir is False on entry, the sheet is left exactly as it
        ' was.
        While seguir = True
            If Globals.ThisWorkbook.ActiveSheet.Name = "Mayor Contable" Or Globals.ThisWorkbook.ActiveSheet.Name = "Extracto Bancario" Then

                Globals.ThisWorkbook.ActiveSheet.Select ' Hay que asignarle un libro y una hoja de trabajo

                ' Copying puts the sheet into copy mode; the CutCopyMode reset below ends that
                ' mode before any rows are deleted.
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy
                ' EntireRow of whole columns spans every row of the sheet, so the steps below
                ' unhide every row, while EntireColumn covers only columns A to I.
                hiddencolumns1 = Globals.ThisWorkbook.ActiveSheet.Columns("A:I")

                hiddencolumns1.Hyperlinks.Delete       ' This is the trick
                hiddencolumns1.EntireRow.Hidden = False ' Unhides all rows
                hiddencolumns1.EntireColumn.Hidden = False ' Unhides all columns
                hiddencolumns1 = Nothing

                ' Setting CutCopyMode to 0 cancels the copy mode started above and clears the
                ' moving border around the copied columns.
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = 0

                ' Finds the last used row. For each of columns A to H, End(xlUp) from the sheet's
                ' bottom row stops at that column's lowest non-empty cell, or row 1 if the column
                ' is empty, and formula.Max keeps the largest. Example: data ending at row 40 in A
                ' and at row 42 in H gives 42.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                ' With only a header row, or an empty sheet, totalfilas is 1 and the pass is
                ' skipped. Row 1 is never tested, deleted or filled in any pass.
                If totalfilas > 1 Then
                    ' Walks upward so that deleting row i shifts up only rows below it, which have
                    ' already been checked. Walking downward would skip the row that moves up into
                    ' position i.
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Together, the four nested tests delete the row when columns G and H are
                        ' each empty or zero, in any mix. Example: G empty with H 0 is caught by
                        ' the third test; G 0 with H 12.5 fails all four, so that row stays.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            ' EntireRow.Delete shifts every lower row up by one; seleccion serves
                            ' only to reach the row through its G cell.
                            seleccion.EntireRow.Delete
                        Else
                            ' Reached only when the first test failed, so this handles rows where
                            ' both amounts are written as zero.
                            If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                seleccion.EntireRow.Delete
                            Else
                                ' This test and the next one cover the mixed cases, where one
                                ' column is blank and the other is zero.
                                If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                    seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                    seleccion.EntireRow.Delete
                                Else
                                    If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                                        seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                        seleccion.EntireRow.Delete
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Measures again because the delete pass may have removed rows, so this pass and
                ' the next cover only the rows that remain.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Writes 0 into each empty G cell from the last row up to row 2. Every row
                        ' kept by the delete pass has a non-zero value in G or H, so this pass,
                        ' together with the H pass, leaves no blank in either column.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next
                End If
                ' Same measurement as before the G pass. The G fill writes only inside rows 2 to
                ' totalfilas, so the last used row cannot grow.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        ' Same fill for column H. After it, every row from 2 to the last used row
                        ' has a value in both G and H.
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next
                End If

                ' Leaves this sheet active with A1 as the selection once the rows have been
                ' deleted and filled.
                Globals.ThisWorkbook.ActiveSheet.Activate
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "Reporte" Then
                ' The Reporte sheet keeps its rows, hyperlinks and hidden state; only the
                ' selection moves to A1.
                Globals.ThisWorkbook.ActiveSheet.Select
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "Conciliados" Then
                Globals.ThisWorkbook.ActiveSheet.Select ' Hay que asignarle un libro y una hoja de trabajo

                ' Conciliados spans eleven columns, so the copy, the hyperlink removal and the
                ' unhide cover A to K instead of A to I.
                Globals.ThisWorkbook.ActiveSheet.Columns("A:K").Copy
                hiddencolumns2 = Globals.ThisWorkbook.ActiveSheet.Columns("A:K")

                hiddencolumns2.Hyperlinks.Delete       ' This is the trick
                hiddencolumns2.EntireRow.Hidden = False ' Unhides all rows
                hiddencolumns2.EntireColumn.Hidden = False ' Unhides all columns
                hiddencolumns2 = Nothing

                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = 0

                ' Last used row over columns A to K, a wider set than in the other branches, so
                ' rows whose only data sits in I, J or K are still reached by the delete pass.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                ' Uses the same empty-or-zero rule on G and H as the first branch; G and H stay
                ' fixed as columns 7 and 8 despite the wider range.
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            seleccion.EntireRow.Delete
                        Else
                            If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                seleccion.EntireRow.Delete
                            Else
                                If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                    seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                    seleccion.EntireRow.Delete
                                Else
                                    If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                                        seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                        seleccion.EntireRow.Delete
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Measured afresh after the deletes, with no offset, so the G fill reaches every
                ' remaining row down to the true last row.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next
                End If
                ' Subtracting 9 keeps the H fill off the bottom nine rows of the used range.
                ' Example: last used row 50 gives 41, so H is filled from row 41 up to row 2, and
                ' rows 42 to 50 keep any blank H cells.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next
                End If

                Globals.ThisWorkbook.ActiveSheet.Activate
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select
            ElseIf Globals.ThisWorkbook.ActiveSheet.Name = "No Conciliados" Then
                Globals.ThisWorkbook.ActiveSheet.Select ' Hay que asignarle un libro y una hoja de trabajo

                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy
                hiddencolumns3 = Globals.ThisWorkbook.ActiveSheet.Columns("A:I")

                hiddencolumns3.Hyperlinks.Delete       ' This is the trick
                hiddencolumns3.EntireRow.Hidden = False ' Unhides all rows
                hiddencolumns3.EntireColumn.Hidden = False ' Unhides all columns
                hiddencolumns3 = Nothing

                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = 0

                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9

                ' Rows are only deleted within rows 2 to totalfilas. The nine excluded bottom rows
                ' move up as rows above them are deleted, but they are never tested.
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            seleccion.EntireRow.Delete
                        Else
                            If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                seleccion.EntireRow.Delete
                            Else
                                If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                    seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                    seleccion.EntireRow.Delete
                                Else
                                    If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                                        seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                        seleccion.EntireRow.Delete
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Measured again with the same minus 9 after the deletes, so the G fill also skips
                ' the bottom nine rows of what remains.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next
                End If
                ' Same measurement as for the G fill, since filling G adds no rows; the H fill
                ' skips the same nine bottom rows.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row) - 9
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next
                End If

                Globals.ThisWorkbook.ActiveSheet.Activate
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select

            Else
                Globals.ThisWorkbook.ActiveSheet.Select ' Hay que asignarle un libro y una hoja de trabajo

                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Copy
                hiddencolumns4 = Globals.ThisWorkbook.ActiveSheet.Columns("A:I")

                hiddencolumns4.Hyperlinks.Delete       ' This is the trick
                hiddencolumns4.EntireRow.Hidden = False ' Unhides all rows
                hiddencolumns4.EntireColumn.Hidden = False ' Unhides all columns
                hiddencolumns4 = Nothing

                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = 0

                ' Only columns A to E set the last row here, although G and H are the columns
                ' tested. A row with data only in F to I, below the last entry in A to E, lies
                ' beyond totalfilas and is not visited.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                ' Applies the same empty-or-zero rule on G and H, limited to rows 2 to the last
                ' row found in columns A to E.
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                            seleccion.EntireRow.Delete
                        Else
                            If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                seleccion.EntireRow.Delete
                            Else
                                If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0 Then
                                    seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                    seleccion.EntireRow.Delete
                                Else
                                    If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0 And Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                                        seleccion = Globals.ThisWorkbook.ActiveSheet.Cells(i, 7)
                                        seleccion.EntireRow.Delete
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' Measured again over A to E after the deletes, so the G fill covers the rows that
                ' remain within that span.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 7).Value = 0
                        End If
                    Next
                End If
                ' Same A to E measurement for the H fill; the G fill does not change it.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.ActiveSheet.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
                If totalfilas > 1 Then
                    For i = totalfilas To 2 Step -1
                        If i > totalfilas Then Exit For
                        If Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = Nothing Then
                            Globals.ThisWorkbook.ActiveSheet.Cells(i, 8).Value = 0
                        End If
                    Next
                End If

                ' Leaves this sheet active with A1 selected, as every other branch does.
                Globals.ThisWorkbook.ActiveSheet.Activate
                Globals.ThisWorkbook.ActiveSheet.Cells(1, 1).Select
            End If
            ' Exits after the single pass whichever branch ran, so seguir is checked only once, on
            ' entry.
            Exit Sub
        End While
    End Sub
End Module
