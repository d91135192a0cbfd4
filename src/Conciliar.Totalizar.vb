Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Partial Module Conciliar

    Public Sub Totalizar()
        ' The body runs at most once because it ends in Return, and nothing is written unless
        ' seguir is True.
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            Dim hoja As Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")
            Dim celdas As Range = Globals.ThisWorkbook.Worksheets("No Conciliados").Cells

            ' The last data row is the largest last-used row across columns A to I, so a shorter
            ' column does not pull the footer up into the data.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("No Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
        Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()

            ' Rows are relative to the formula cell: with totalfilas 10 this cell is row 12 and
            ' sums rows 2 to 11 of its own column.
            hoja.Cells(totalfilas + 2, 7).formula = "=SUBTOTAL(9,R[" & -(totalfilas) & "]C:R[-1]C)"
            hoja.Cells(totalfilas + 2, 8).formula = "=SUBTOTAL(9,R[" & -(totalfilas) & "]C:R[-1]C)"

            hoja.Cells(totalfilas + 8, 7).Value = "=SUMIF(R[" & -(totalfilas + 6) & "]C[2]:R[" & -7 & "]C[2],""EXTRACTO"",R[" & -(totalfilas + 6) & "]C:R[" & -7 & "]C)"
            hoja.Cells(totalfilas + 8, 8).Value = "=SUMIF(R[" & -(totalfilas + 6) & "]C[1]:R[" & -7 & "]C[1],""EXTRACTO"",R[" & -(totalfilas + 6) & "]C:R[" & -7 & "]C)"

            ' Covers the same span one row lower, so each offset grows by one, and uses the
            ' criterion MAYOR.
            hoja.Cells(totalfilas + 9, 7).Value = "=SUMIF(R[" & -(totalfilas + 7) & "]C[2]:R[" & -8 & "]C[2],""MAYOR"",R[" & -(totalfilas + 7) & "]C:R[" & -8 & "]C)"
            hoja.Cells(totalfilas + 9, 8).Value = "=SUMIF(R[" & -(totalfilas + 7) & "]C[1]:R[" & -8 & "]C[1],""MAYOR"",R[" & -(totalfilas + 7) & "]C:R[" & -8 & "]C)"

            Globals.ThisWorkbook.Worksheets("No Conciliados").Activate()
            ' Writing through ActiveCell needs this sheet active, which is why the sheet is
            ' activated just before.
            hoja.Cells(totalfilas + 4, 7).Activate()
            ' Saldo según Empresa is Saldo según Banco plus the column G sum minus the column H
            ' sum.
            Globals.ThisWorkbook.Application.ActiveCell.FormulaR1C1 = "=+R[-1]C+R[-2]C-R[-2]C[1]"

            hoja.Cells(totalfilas + 6, 7).Activate()
            ' Diferencias is Saldo según Empresa minus Saldo según Registros.
            Globals.ThisWorkbook.Application.ActiveCell.FormulaR1C1 = "=+R[-2]C-R[-1]C"

            hoja.Cells(totalfilas + 2, 6).Value = "Sumas"
            hoja.Cells(totalfilas + 3, 6).Value = "Saldo según Banco"
            hoja.Cells(totalfilas + 4, 6).Value = "Saldo según Empresa"
            hoja.Cells(totalfilas + 5, 6).Value = "Saldo según Registros"
            hoja.Cells(totalfilas + 6, 6).Value = "Diferencias"
            hoja.Cells(totalfilas + 8, 6).Value = "Total Banco"
            hoja.Cells(totalfilas + 9, 6).Value = "Total Empresa"

            totalfilas = Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row
            Dim mayor As Object = Globals.ThisWorkbook.Worksheets("Mayor Contable").Cells(totalfilas, 9).Value

            ' An empty cell or a text value, such as a header, counts as 0.
            If mayor = Nothing Or VarType(mayor) = vbString Then
                mayor = 0
            End If

            totalfilas = Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row
            celdas(totalfilas + 5, 7).Value = mayor

            totalfilas = Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row
            Dim extrac As Object = Globals.ThisWorkbook.Worksheets("Extracto Bancario").Cells(totalfilas, 9).Value

            If extrac = Nothing Or VarType(extrac) = vbString Then
                extrac = 0
            End If

            totalfilas = Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row
            ' The bank ending balance goes to the Saldo según Banco row, two rows above the ledger
            ' balance.
            celdas(totalfilas + 3, 7).Value = extrac

            Return
        Loop
    End Sub

End Module
