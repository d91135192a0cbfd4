' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), not Excel itself: the
' members that Conciliar Banco calls, over a ClosedXML workbook that keeps the cells, formulas,
' styles and the .xlsx file. This file: the application, its sheets and WorksheetFunction.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>The application around one open workbook: the active sheet, the clipboard and the
    ''' switches that the add-in turns on and off.</summary>
    Public Class Application
        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384

        Friend ReadOnly Book As XLWorkbook
        Friend Active As Worksheet
        Friend Clipboard As Range
        Private ReadOnly wrappers As New Dictionary(Of IXLWorksheet, Worksheet)

        Public Sub New(book As XLWorkbook)
            Me.Book = book
            Active = Wrap(If(book.Worksheets.FirstOrDefault(Function(w) w.TabActive), book.Worksheet(1)))
        End Sub

        Public ReadOnly Property WorksheetFunction As New WorksheetFunction
        Public Property Visible As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property UseSystemSeparators As Boolean = True

        ''' <summary>0 (False) ends copy mode and empties the clipboard.</summary>
        Public Property CutCopyMode As Integer
            Get
                Return If(Clipboard Is Nothing, 0, 1)
            End Get
            Set(value As Integer)
                If value = 0 Then Clipboard = Nothing
            End Set
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return Active.ActiveCell
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Active.Cells
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Active.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Active.Columns
            End Get
        End Property

        ''' <summary>One wrapper per sheet, so that a sheet's Sort keeps its fields between calls.</summary>
        Friend Function Wrap(sheet As IXLWorksheet) As Worksheet
            If Not wrappers.ContainsKey(sheet) Then wrappers(sheet) = New Worksheet(Me, sheet)
            Return wrappers(sheet)
        End Function

        Friend Sub Forget(sheet As IXLWorksheet)
            wrappers.Remove(sheet)
        End Sub
    End Class

    ''' <summary>The workbook's sheets, by name or by 1-based position.</summary>
    Public Class Sheets
        Private Const DISP_E_BADINDEX As Integer = &H8002000B

        Public ReadOnly Property Application As Application

        Public Sub New(application As Application)
            Me.Application = application
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim sheet As IXLWorksheet = Nothing
                If TypeOf Index Is String Then
                    Application.Book.Worksheets.TryGetWorksheet(CStr(Index), sheet)
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= Count Then
                    sheet = Application.Book.Worksheet(CInt(Index))
                End If
                If sheet Is Nothing Then Throw New COMException("Invalid index.", DISP_E_BADINDEX)
                Return Application.Wrap(sheet)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Application.Book.Worksheets.Count
            End Get
        End Property
    End Class

    ''' <summary>The worksheet functions that the add-in calls, with Excel's rules.</summary>
    Public Class WorksheetFunction
        Private Shared ReadOnly azar As New Random()

        Public Function Max(ParamArray Args() As Object) As Double
            Return Args.Max(Function(arg) CDbl(arg))
        End Function

        ''' <summary>Rounds half away from zero on the decimal value, as Excel does (2.675 gives 2.68).</summary>
        Public Function Round(Arg1 As Object, Arg2 As Object) As Double
            Return CDbl(Math.Round(CDec(Arg1), CInt(Arg2), MidpointRounding.AwayFromZero))
        End Function

        Public Function CountIf(Arg1 As Object, Arg2 As Object) As Double
            Return CountIfs(Arg1, Arg2)
        End Function

        ''' <summary>Counts the positions where every range meets its criterion.</summary>
        Public Function CountIfs(ParamArray Args() As Object) As Double
            Dim valores = Enumerable.Range(0, Args.Length \ 2).Select(Function(k) CType(Args(2 * k), Range).CellValues().ToList()).ToList()
            Dim total As Integer = 0
            For posicion = 0 To valores(0).Count - 1
                Dim p = posicion
                If Enumerable.Range(0, valores.Count).All(Function(k) Matches(valores(k)(p), Args(2 * k + 1))) Then total += 1
            Next
            Return total
        End Function

        ''' <summary>Adds the numbers of Arg3 where Arg1 meets the criterion.</summary>
        Public Function SumIf(Arg1 As Object, Arg2 As Object, Arg3 As Object) As Double
            Dim criterios = CType(Arg1, Range).CellValues().ToList()
            Dim sumandos = CType(Arg3, Range).CellValues().ToList()
            Dim total As Double = 0
            For posicion = 0 To criterios.Count - 1
                If Matches(criterios(posicion), Arg2) AndAlso IsNumber(sumandos(posicion)) Then total += ToNumber(sumandos(posicion))
            Next
            Return total
        End Function

        Public Function RandBetween(Arg1 As Object, Arg2 As Object) As Double
            Return azar.Next(CInt(Arg1), CInt(Arg2) + 1)
        End Function

        ''' <summary>Excel's criteria: an equal value, text without case, "" for a blank cell, and
        ''' "&lt;=" or "&gt;=" before a number.</summary>
        Friend Shared Function Matches(valor As Object, criterio As Object) As Boolean
            If TypeOf criterio IsNot String AndAlso criterio IsNot Nothing Then Return IsNumber(valor) AndAlso ToNumber(valor) = ToNumber(criterio)
            Dim texto = CStr(criterio)
            If texto = "" Then Return valor Is Nothing
            Dim operador = {"<=", ">="}.FirstOrDefault(Function(o) texto.StartsWith(o))
            If operador Is Nothing Then Return TypeOf valor Is String AndAlso String.Compare(CStr(valor), texto, StringComparison.CurrentCultureIgnoreCase) = 0
            Dim limite = Double.Parse(texto.Substring(operador.Length), CultureInfo.CurrentCulture)
            Return IsNumber(valor) AndAlso If(operador = "<=", ToNumber(valor) <= limite, ToNumber(valor) >= limite)
        End Function

        Friend Shared Function IsNumber(valor As Object) As Boolean
            Return valor IsNot Nothing AndAlso (TypeOf valor Is Date OrElse (TypeOf valor IsNot String AndAlso TypeOf valor IsNot Boolean AndAlso IsNumeric(valor)))
        End Function

        Friend Shared Function ToNumber(valor As Object) As Double
            Return If(TypeOf valor Is Date, CDate(valor).ToOADate(), CDbl(valor))
        End Function
    End Class

End Namespace
