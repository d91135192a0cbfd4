' Stand-in for Excel's object model, not Excel itself (see Application.vb). This file: the range
' and its interior, font and hyperlinks.
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    ''' <summary>A block of cells of one sheet, from row R1 and column C1 to row R2 and column C2.</summary>
    Public Class Range
        Friend ReadOnly Owner As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly kind As RangeKind

        Friend Sub New(owner As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As RangeKind = RangeKind.Cells)
            Me.Owner = owner
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            Me.kind = kind
        End Sub

        Private ReadOnly Property Block As IXLRange
            Get
                Return Owner.Sheet.Range(R1, C1, R2, C2)
            End Get
        End Property

        ''' <summary>The style of the cells, kept on whole rows or columns when the range is one.</summary>
        Private ReadOnly Property Style As IXLStyle
            Get
                If kind = RangeKind.Rows Then Return Owner.Sheet.Rows(R1, R2).Style
                If kind = RangeKind.Columns Then Return Owner.Sheet.Columns(C1, C2).Style
                Return Block.Style
            End Get
        End Property

        ''' <summary>The cell at RowIndex, ColumnIndex counted from the range's first cell; setting it
        ''' sets that cell's value.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Dim fila = R1 + CInt(RowIndex) - 1, columna = C1 + CInt(If(ColumnIndex, 1)) - 1
                Return New Range(Owner, fila, columna, fila, columna)
            End Get
            Set(value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        ''' <summary>The first cell's value (Nothing when blank); setting it fills every cell. Text
        ''' that starts with "=" is a formula, in A1 or R1C1 form.</summary>
        Public Property Value As Object
            Get
                Return FromXL(Owner.Sheet.Cell(R1, C1).Value)
            End Get
            Set(value As Object)
                For Each celda In Block.Cells()
                    Dim texto = TryCast(value, String)
                    If texto IsNot Nothing AndAlso texto.StartsWith("=") Then
                        SetFormula(celda, texto)
                    ElseIf value Is Nothing OrElse "".Equals(texto) Then
                        celda.Value = Blank.Value
                    ElseIf texto IsNot Nothing Then
                        celda.Value = texto
                    ElseIf TypeOf value Is Date Then
                        celda.Value = CDate(value)
                    ElseIf TypeOf value Is Boolean Then
                        celda.Value = CBool(value)
                    Else
                        celda.Value = CDbl(value)
                    End If
                Next
            End Set
        End Property

        Public WriteOnly Property Formula As Object
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        Public WriteOnly Property FormulaR1C1 As Object
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        ''' <summary>Cells counted; for Rows or Columns, the rows or columns.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If kind = RangeKind.Rows Then Return R2 - R1 + 1
                If kind = RangeKind.Columns Then Return C2 - C1 + 1
                Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True) As String
            Get
                Dim celda = Function(fila As Integer, columna As Integer) If(CBool(ColumnAbsolute), "$", "") & XLHelper.GetColumnLetterFromNumber(columna) & If(CBool(RowAbsolute), "$", "") & fila
                Return celda(R1, C1) & If(R1 = R2 AndAlso C1 = C2, "", ":" & celda(R2, C2))
            End Get
        End Property

        ''' <summary>Ctrl+Up from the first cell: to the top of the block of filled cells it is in, or
        ''' up to the next filled cell, or to row 1.</summary>
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                Dim llenas = New HashSet(Of Integer)(Owner.Sheet.Column(C1).CellsUsed(XLCellsUsedOptions.Contents).Select(Function(c) c.Address.RowNumber))
                Dim fila = R1
                If llenas.Contains(fila) AndAlso llenas.Contains(fila - 1) Then
                    While llenas.Contains(fila - 1)
                        fila -= 1
                    End While
                Else
                    fila = llenas.Where(Function(f) f < R1).DefaultIfEmpty(1).Max()
                End If
                Return New Range(Owner, fila, C1, fila, C1)
            End Get
        End Property

        Public Sub Copy()
            Owner.App.Clipboard = Me
        End Sub

        Public Sub [Select]()
            Owner.Selection = Me
            Owner.ActiveCell = New Range(Owner, R1, C1, R1, C1)
        End Sub

        Public Sub Activate()
            Owner.ActiveCell = New Range(Owner, R1, C1, R1, C1)
        End Sub

        Public Sub Clear()
            Hyperlinks.Delete()
            Block.Clear()
        End Sub

        ''' <summary>Deletes the rows or columns, or the cells shifting up, and the rest moves in.</summary>
        Public Sub Delete()
            If kind = RangeKind.Rows Then
                Owner.Sheet.Rows(R1, R2).Delete()
            ElseIf kind = RangeKind.Columns Then
                Owner.Sheet.Columns(C1, C2).Delete()
            Else
                Block.Delete(XLShiftDeletedCells.ShiftCellsUp)
            End If
        End Sub

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Owner, R1, 1, R2, Application.MaxColumns, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Owner, 1, C1, Application.MaxRows, C2, RangeKind.Columns)
            End Get
        End Property

        ''' <summary>Hides or shows the rows (of a Rows range) or the columns (of a Columns range).</summary>
        Public WriteOnly Property Hidden As Boolean
            Set(value As Boolean)
                If kind = RangeKind.Columns Then
                    For Each columna In Owner.Sheet.Columns().Where(Function(c) c.ColumnNumber() >= C1 AndAlso c.ColumnNumber() <= C2).ToList()
                        If value Then columna.Hide() Else columna.Unhide()
                    Next
                Else
                    For Each fila In Owner.Sheet.Rows().Where(Function(r) r.RowNumber() >= R1 AndAlso r.RowNumber() <= R2).ToList()
                        If value Then fila.Hide() Else fila.Unhide()
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Style)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Style)
            End Get
        End Property

        Public WriteOnly Property NumberFormat As Object
            Set(value As Object)
                Style.NumberFormat.Format = CStr(value)
            End Set
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        ''' <summary>With Field and Criteria1, hides the rows under the first one whose cell in that
        ''' field does not meet the criterion ("=" keeps the blank ones); with Field alone, shows them
        ''' again; with nothing, removes the AutoFilter.</summary>
        Public Function AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing, Optional [Operator] As XlAutoFilterOperator = XlAutoFilterOperator.xlAnd) As Object
            If Field Is Nothing Then
                Owner.AutoFilterMode = False
                Return True
            End If
            Dim ultima = Math.Min(R2, Owner.LastRow(C1, C2))
            Owner.Sheet.Range(R1, C1, ultima, C2).SetAutoFilter()
            For fila = R1 + 1 To ultima
                Dim criterio = CStr(If(Criteria1, ""))
                Dim visible = Criteria1 Is Nothing OrElse WorksheetFunction.Matches(FromXL(Owner.Sheet.Cell(fila, C1 + CInt(Field) - 1).Value), If(criterio.StartsWith("="), criterio.Substring(1), criterio))
                If visible Then Owner.Sheet.Row(fila).Unhide() Else Owner.Sheet.Row(fila).Hide()
            Next
            Return True
        End Function

        ''' <summary>The values of the range's cells, row by row.</summary>
        Friend Iterator Function CellValues() As IEnumerable(Of Object)
            For fila = R1 To R2
                For columna = C1 To C2
                    Yield FromXL(Owner.Sheet.Cell(fila, columna).Value)
                Next
            Next
        End Function

        ''' <summary>A cell value as Excel hands it to VB: Nothing when blank, Double, String, Boolean,
        ''' Date, or the error's text.</summary>
        Friend Shared Function FromXL(valor As XLCellValue) As Object
            Select Case valor.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Number : Return valor.GetNumber()
                Case XLDataType.Boolean : Return valor.GetBoolean()
                Case XLDataType.DateTime : Return valor.GetDateTime()
                Case XLDataType.TimeSpan : Return valor.GetUnifiedNumber()
                Case Else : Return valor.ToString()
            End Select
        End Function

        ''' <summary>A formula with R1C1 references (R[-1]C, R2C3) is taken as R1C1, as Excel does.</summary>
        Private Shared Sub SetFormula(celda As IXLCell, texto As String)
            Dim sinTextos = Regex.Replace(texto, """[^""]*""", "")
            If Regex.IsMatch(sinTextos, "(?<![A-Za-z])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z(])") Then
                celda.FormulaR1C1 = texto
            Else
                celda.FormulaA1 = texto
            End If
        End Sub
    End Class

    ''' <summary>The fill of a range: ColorIndex from Excel's 56-colour palette, or Color as a BGR number.</summary>
    Public Class Interior
        Private ReadOnly zona As IXLStyle

        Friend Sub New(zona As IXLStyle)
            Me.zona = zona
        End Sub

        Public WriteOnly Property ColorIndex As Object
            Set(value As Object)
                zona.Fill.BackgroundColor = XLColor.FromIndex(CInt(value) + 7)
            End Set
        End Property

        Public WriteOnly Property Color As Object
            Set(value As Object)
                Dim bgr = CInt(value)
                zona.Fill.BackgroundColor = XLColor.FromArgb(bgr And &HFF, (bgr >> 8) And &HFF, (bgr >> 16) And &HFF)
            End Set
        End Property
    End Class

    Public Class Font
        Private ReadOnly zona As IXLStyle

        Friend Sub New(zona As IXLStyle)
            Me.zona = zona
        End Sub

        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                zona.Font.Bold = value
            End Set
        End Property
    End Class

    ''' <summary>The links of a range.</summary>
    Public Class Hyperlinks
        Private ReadOnly zona As Range

        Friend Sub New(zona As Range)
            Me.zona = zona
        End Sub

        ''' <summary>Links the Anchor cell to SubAddress in the workbook (or to Address outside it)
        ''' and shows TextToDisplay in it.</summary>
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Object
            Dim celda As Range = Anchor
            Dim enlace = If(Address = "", New XLHyperlink(CStr(SubAddress)), New XLHyperlink(New Uri(Address)))
            If ScreenTip IsNot Nothing Then enlace.Tooltip = CStr(ScreenTip)
            celda.Owner.Sheet.Cell(celda.R1, celda.C1).SetHyperlink(enlace)
            If TextToDisplay IsNot Nothing Then celda.Value = TextToDisplay
            Return enlace
        End Function

        ''' <summary>Removes the links; the cells keep their text.</summary>
        Public Sub Delete()
            For Each enlace In zona.Owner.Sheet.Hyperlinks.ToList()
                Dim celda = enlace.Cell.Address
                If celda.RowNumber >= zona.R1 AndAlso celda.RowNumber <= zona.R2 AndAlso celda.ColumnNumber >= zona.C1 AndAlso celda.ColumnNumber <= zona.C2 Then
                    zona.Owner.Sheet.Hyperlinks.Delete(celda)
                End If
            Next
        End Sub
    End Class

End Namespace
