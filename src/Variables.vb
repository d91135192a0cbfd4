Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The state that every step of the reconciliation reads and writes.
''' </summary>
Module Variables
    ' False stops every later step of the run.
    Public seguir As Boolean
    ' The criteria ticked in the Parámetros dialog, 1 to 10.
    Public parametro1, parametro2, parametro3, parametro4, parametro5 As Boolean
    Public parametro6, parametro7, parametro8, parametro9, parametro10 As Boolean
    ' The tolerance typed in the dialog, rounded to cents; 0 when the box is empty.
    Public ValorTolerancia As Double
    ' Rows and the row window being scanned. i and j stay module-level because some steps read j
    ' after its For loop has ended.
    Public totalfilas, filaInicio, filaFinal As Long
    Public i, j As Long
    ' The amounts and cell addresses of the pair being compared.
    Public valorCelda1, valorCelda2 As Double
    Public ReferenciaCelda1, ReferenciaCelda2 As String
    ' How many rows share an amount, read from column L or O.
    Public ValorRepetido As Long
    Public completo As Boolean
    Public contarhojas As Integer
    Public seleccion As Excel.Range

    ''' <summary>The worksheet functions of the open workbook's application.</summary>
    Public ReadOnly Property formula As Excel.WorksheetFunction
        Get
            Return Globals.ThisWorkbook.Application.WorksheetFunction
        End Get
    End Property
End Module
