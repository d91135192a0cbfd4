Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Partial Module Conciliar
    Sub CopiarHoja()
        ' The body runs at most once: only when seguir is True on entry, and the Exit Do at the
        ' end stops any second pass.
        Do While seguir
            Globals.ThisWorkbook.Activate()
            ' Copy with After set to the last sheet puts the clone at the end of the workbook,
            ' which is why the next line can find it by index Count. The rename fails if a sheet
            ' called Conciliados already exists.
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).Name = "Conciliados"
            ' The sheet must be active because the later Select and Paste calls work on the active
            ' sheet's selection.
            Globals.ThisWorkbook.Worksheets("Conciliados").Activate()
            'Borramos las columnas
            Globals.ThisWorkbook.Worksheets("Conciliados").Columns("I").Delete()
            'Pones los nombres de cabecera
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("I1").Value = "ORIGEN"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("J1").Value = "IMPORTES"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("K1").Value = "ENTERO"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("L1").Value = "CONTAR"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("M1").Value = "ESTADO"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("N1").Value = "CELDA"
            ' totalfilas is the deepest last-used row over columns A to H. Each column's last row
            ' is found by jumping up from the sheet's bottom row. For example, if A ends at row
            ' 120 and H at 118, totalfilas is 120, so a blank cell at the foot of one column does
            ' not cut rows off.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Conciliados").Range("I2") = "MAYOR"
            ' Copying the single tag cell and pasting it onto I2:I{totalfilas} repeats MAYOR down
            ' every ledger row. Worksheet.Paste with no destination writes into the current
            ' selection, so the Select must come first.
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("I2").Copy
            Globals.ThisWorkbook.Worksheets("Conciliados").Range(Globals.ThisWorkbook.Worksheets("Conciliados").Cells(2, 9), Globals.ThisWorkbook.Worksheets("Conciliados").Cells(totalfilas, 9)).Select
            Globals.ThisWorkbook.Worksheets("Conciliados").Paste

            '   ahora vamos a copiar la extracto bancario.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            ' Row 1 is skipped so the bank headings are not appended. Here totalfilas holds the
            ' bank sheet's last row, and the clipboard keeps this block through the next recount.
            Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range(Globals.ThisWorkbook.Worksheets("Extracto Bancario").Cells(2, 1), Globals.ThisWorkbook.Worksheets("Extracto Bancario").Cells(totalfilas, 8)).Copy

            ' Recounted on Conciliados so the bank block lands right below the last ledger row.
            ' This overwrites the bank row count held in totalfilas.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

            Globals.ThisWorkbook.Worksheets("Conciliados").Cells(totalfilas + 1, 1).Select
            Globals.ThisWorkbook.Worksheets("Conciliados").Paste
            ' Only the first bank row is tagged directly; copying it lets the next Paste repeat
            ' EXTRACTO down the block.
            Globals.ThisWorkbook.Worksheets("Conciliados").Cells(totalfilas + 1, 9) = "EXTRACTO"
            Globals.ThisWorkbook.Worksheets("Conciliados").Cells(totalfilas + 1, 9).Copy
            ' filaInicio recomputes the bank sheet's last row, so the appended block has
            ' filaInicio - 1 rows. For example, a ledger ending at row 120 and a bank sheet ending
            ' at row 51 give the range I121 to I170.
            filaInicio = formula.Max(Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Extracto Bancario").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Conciliados").Range(Globals.ThisWorkbook.Worksheets("Conciliados").Cells((totalfilas + 1), 9), Globals.ThisWorkbook.Worksheets("Conciliados").Cells((totalfilas + filaInicio - 1), 9)).Select
            Globals.ThisWorkbook.Worksheets("Conciliados").Paste
            ' The same row span, widened to columns A to I, gets one fill colour that sets the
            ' bank rows apart on the sheet.
            Globals.ThisWorkbook.Worksheets("Conciliados").Range(Globals.ThisWorkbook.Worksheets("Conciliados").Cells((totalfilas + 1), 1), Globals.ThisWorkbook.Worksheets("Conciliados").Cells((totalfilas + filaInicio - 1), 9)).Interior.Color = 5296274
            Exit Do
        Loop
    End Sub


End Module
