' Stand-in for Excel's object model, not Excel itself (see Application.vb). This file: the
' worksheet and its Sort.
Imports System.Globalization
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>One worksheet of the workbook.</summary>
    Public Class Worksheet
        Friend ReadOnly App As Application
        Friend ReadOnly Sheet As IXLWorksheet
        Friend Selection As Range
        Friend ActiveCell As Range

        Friend Sub New(app As Application, sheet As IXLWorksheet)
            Me.App = app
            Me.Sheet = sheet
            Sort = New Sort(Me)
            Selection = Cells(1, 1)
            ActiveCell = Selection
        End Sub

        Public ReadOnly Property Sort As Sort

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public Sub Activate()
            App.Active = Me
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        ''' <summary>Removes the sheet; when it was active, the sheet that takes its place becomes active.</summary>
        Public Sub Delete()
            Dim posicion = Sheet.Position
            App.Forget(Sheet)
            Sheet.Delete()
            If App.Active Is Me Then App.Active = App.Wrap(App.Book.Worksheet(Math.Min(posicion, App.Book.Worksheets.Count)))
        End Sub

        ''' <summary>Copies the sheet before or after another one, as "Name (2)", and activates the copy.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim posicion = If(After IsNot Nothing, CType(After, Worksheet).Sheet.Position + 1, CType(Before, Worksheet).Sheet.Position)
            Dim numero = 2
            While App.Book.Worksheets.Contains(Name & " (" & numero & ")")
                numero += 1
            End While
            App.Wrap(Sheet.CopyTo(Name & " (" & numero & ")", posicion)).Activate()
        End Sub

        ''' <summary>Pastes the copied range into this sheet's selection. One copied cell fills the
        ''' whole selection; a larger range goes from the selection's first cell, and of a filtered
        ''' range only the visible rows are taken.</summary>
        Public Sub Paste()
            Dim origen = App.Clipboard
            If origen.R1 = origen.R2 AndAlso origen.C1 = origen.C2 Then
                For fila = Selection.R1 To Selection.R2
                    For columna = Selection.C1 To Selection.C2
                        Sheet.Cell(fila, columna).CopyFrom(origen.Owner.Sheet.Cell(origen.R1, origen.C1))
                    Next
                Next
                Return
            End If
            Dim destino = Selection.R1
            Dim ultima = Math.Min(origen.R2, origen.Owner.LastRow(origen.C1, origen.C2))
            For fila = origen.R1 To ultima
                If Not (origen.Owner.AutoFilterMode AndAlso origen.Owner.Sheet.Row(fila).IsHidden) Then
                    origen.Owner.Sheet.Range(fila, origen.C1, fila, origen.C2).CopyTo(Sheet.Cell(destino, Selection.C1))
                    destino += 1
                End If
            Next
        End Sub

        ''' <summary>A range by address ("A1", "A1:B2", "J:L") or by its corner cells. Setting it
        ''' sets the value of every cell, as Excel's default member does.</summary>
        Public Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Object
            Get
                Dim primero = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Parse(CStr(Cell1)))
                If Cell2 Is Nothing Then Return primero
                Dim segundo = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Parse(CStr(Cell2)))
                Return New Range(Me, Math.Min(primero.R1, segundo.R1), Math.Min(primero.C1, segundo.C1), Math.Max(primero.R2, segundo.R2), Math.Max(primero.C2, segundo.C2))
            End Get
            Set(value As Object)
                CType(Range(Cell1, Cell2), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Application.MaxRows, Application.MaxColumns)
            End Get
        End Property

        ''' <summary>All columns, or those that Index names ("I", "A:N").</summary>
        Public ReadOnly Property Columns(Optional Index As Object = Nothing) As Range
            Get
                If Index Is Nothing Then Return New Range(Me, 1, 1, Application.MaxRows, Application.MaxColumns, RangeKind.Columns)
                Return Parse(CStr(Index)).EntireColumn
            End Get
        End Property

        ''' <summary>All rows, or the one numbered Index.</summary>
        Public ReadOnly Property Rows(Optional Index As Object = Nothing) As Range
            Get
                If Index Is Nothing Then Return New Range(Me, 1, 1, Application.MaxRows, Application.MaxColumns, RangeKind.Rows)
                Return New Range(Me, CInt(Index), 1, CInt(Index), Application.MaxColumns, RangeKind.Rows)
            End Get
        End Property

        ''' <summary>Whether the sheet has an AutoFilter; False removes it and shows the rows it hid.</summary>
        Public Property AutoFilterMode As Boolean
            Get
                Return Sheet.AutoFilter.IsEnabled
            End Get
            Set(value As Boolean)
                If value OrElse Not Sheet.AutoFilter.IsEnabled Then Return
                For Each fila In Sheet.AutoFilter.Range.Rows()
                    Sheet.Row(fila.RowNumber()).Unhide()
                Next
                Sheet.AutoFilter.IsEnabled = False
            End Set
        End Property

        ''' <summary>The last row with contents in the columns from primera to ultima (1 when none).</summary>
        Friend Function LastRow(primera As Integer, ultima As Integer) As Integer
            Dim celda = Sheet.Range(1, primera, Application.MaxRows, ultima).LastCellUsed(XLCellsUsedOptions.Contents)
            Return If(celda Is Nothing, 1, celda.Address.RowNumber)
        End Function

        Private Function Parse(direccion As String) As Range
            Dim partes = direccion.Replace("$", "").Split(":"c)
            Dim desde = ParseCell(partes(0), True)
            Dim hasta = ParseCell(partes(partes.Length - 1), False)
            Dim tipo = If(Char.IsLetter(partes(0)(partes(0).Length - 1)), RangeKind.Columns, RangeKind.Cells)
            Return New Range(Me, desde.Item1, desde.Item2, hasta.Item1, hasta.Item2, tipo)
        End Function

        ''' <summary>"B7" gives (7, 2); a column alone ("B") spans every row.</summary>
        Private Shared Function ParseCell(texto As String, inicio As Boolean) As Tuple(Of Integer, Integer)
            Dim letras = New String(texto.TakeWhile(AddressOf Char.IsLetter).ToArray())
            Dim numero = texto.Substring(letras.Length)
            Dim fila = If(numero = "", If(inicio, 1, Application.MaxRows), Integer.Parse(numero, CultureInfo.InvariantCulture))
            Return Tuple.Create(fila, XLHelper.GetColumnNumberFromLetter(letras))
        End Function
    End Class

    ''' <summary>The sheet's sort: fields kept until cleared, applied to the rows under the header.</summary>
    Public Class Sort
        Private ReadOnly hoja As Worksheet
        Private zona As Range

        Friend Sub New(hoja As Worksheet)
            Me.hoja = hoja
        End Sub

        Public ReadOnly Property SortFields As New SortFields
        Public Property Header As XlYesNoGuess = XlYesNoGuess.xlNo
        Public Property MatchCase As Boolean
        Public Property Orientation As XlSortOrientation = XlSortOrientation.xlSortColumns
        Public Property SortMethod As XlSortMethod = XlSortMethod.xlPinYin

        Public Sub SetRange(Rng As Range)
            zona = Rng
        End Sub

        ''' <summary>Sorts whole rows of the range ascending (values, formulas, colours and links move
        ''' together): numbers before text, text without case, blanks last. Rows equal on every key
        ''' keep their order.</summary>
        Public Sub Apply()
            Dim primera = zona.R1 + If(Header = XlYesNoGuess.xlYes, 1, 0)
            Dim ultima = Math.Min(zona.R2, hoja.LastRow(zona.C1, zona.C2))
            If ultima <= primera Then Return
            Dim filas = Enumerable.Range(primera, ultima - primera + 1).ToList()
            Dim claves = filas.ToDictionary(Function(f) f, Function(f) SortFields.Items.Select(Function(k) Range.FromXL(hoja.Sheet.Cell(f, k.Key.C1).Value)).ToArray())
            Dim orden = filas.OrderBy(Function(f) f, Comparer(Of Integer).Create(
                Function(a, b)
                    For k = 0 To SortFields.Items.Count - 1
                        Dim resultado = Compare(claves(a)(k), claves(b)(k))
                        If resultado <> 0 Then Return resultado
                    Next
                    Return 0
                End Function)).ToList()
            Dim copia = hoja.App.Book.AddWorksheet()
            For k = 0 To orden.Count - 1
                hoja.Sheet.Range(orden(k), zona.C1, orden(k), zona.C2).CopyTo(copia.Cell(k + 1, 1))
            Next
            hoja.Sheet.Range(primera, zona.C1, ultima, zona.C2).Clear()
            copia.Range(1, 1, orden.Count, zona.C2 - zona.C1 + 1).CopyTo(hoja.Sheet.Cell(primera, zona.C1))
            copia.Delete()
        End Sub

        Private Function Compare(a As Object, b As Object) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, 1, 0) - If(b Is Nothing, 1, 0)
            If Rank(a) <> Rank(b) Then Return Rank(a).CompareTo(Rank(b))
            If Rank(a) = 0 Then Return WorksheetFunction.ToNumber(a).CompareTo(WorksheetFunction.ToNumber(b))
            Return String.Compare(CStr(a), CStr(b), CultureInfo.CurrentCulture, If(MatchCase, CompareOptions.None, CompareOptions.IgnoreCase))
        End Function

        ''' <summary>Excel's order of types: numbers, text, logical values.</summary>
        Private Shared Function Rank(valor As Object) As Integer
            Return If(WorksheetFunction.IsNumber(valor), 0, If(TypeOf valor Is Boolean, 2, 1))
        End Function
    End Class

    Public Class SortFields
        Friend ReadOnly Items As New List(Of SortField)

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function Add(Key As Range, Optional SortOn As Object = Nothing, Optional Order As Object = XlSortOrder.xlAscending, Optional CustomOrder As Object = Nothing, Optional DataOption As Object = XlSortDataOption.xlSortNormal) As SortField
            Dim campo = New SortField With {.Key = Key}
            Items.Add(campo)
            Return campo
        End Function
    End Class

    Public Class SortField
        Friend Key As Range
    End Class

End Namespace
