Imports System.IO
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports Conciliar_Banco

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the workbooks the tests run on, sets the saved choices, runs the host and reads the result.
''' </summary>
Friend Module Ayudas

    ''' <summary>A row of an input sheet: A fecha, D código, E referencia, G debe, H haber, I saldo.</summary>
    Function Movimiento(fecha As String, codigo As Object, referencia As Object, debe As Object, haber As Object, saldo As Object) As Object()
        Return {If(fecha Is Nothing, Nothing, CObj(Date.Parse(fecha, Globalization.CultureInfo.InvariantCulture))), "CB", "Movimiento", codigo, referencia, "", debe, haber, saldo}
    End Function

    ''' <summary>A copy of the shipped workbook with these rows under the headers.</summary>
    Function NuevoLibro(mayor As Object()(), extracto As Object()(), Optional cambio As Action(Of XLWorkbook) = Nothing) As String
        Dim ruta = Path.Combine(Path.GetTempPath(), "conciliar-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using libro As New XLWorkbook(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConciliarBanco.xlsx"))
            For Each par In {Tuple.Create("Mayor Contable", mayor), Tuple.Create("Extracto Bancario", extracto)}
                For fila = 0 To par.Item2.Length - 1
                    For columna = 0 To 8
                        Dim valor = par.Item2(fila)(columna)
                        If valor IsNot Nothing Then libro.Worksheet(par.Item1).Cell(fila + 2, columna + 1).Value = XLCellValue.FromObject(valor)
                    Next
                Next
            Next
            If cambio IsNot Nothing Then cambio(libro)
            libro.SaveAs(ruta)
        End Using
        Return ruta
    End Function

    ''' <summary>Stores the ticked criteria and the tolerance as the Parámetros dialog does, and
    ''' starts the trial count afresh, as on a new installation.</summary>
    Sub Ajustes(tolerancia As String, ParamArray criterios() As Integer)
        Dim ajuste = Conciliar_Banco.My.MySettings.Default
        For k = 1 To 10
            ajuste("Check" & k) = criterios.Contains(k)
        Next
        ajuste.Text1 = tolerancia
        ajuste.Ejecucion = 0
        ajuste.Save()
    End Sub

    ''' <summary>Runs the host on the workbook and returns what the message boxes said.</summary>
    Function Ejecutar(ruta As String, hoja As String, ParamArray botones() As String) As List(Of String)
        Using dialogos As New Dialogos()
            Host.Anfitrion.Ejecutar(ruta, hoja, botones)
            Return dialogos.Mensajes
        End Using
    End Function

    Function Abrir(ruta As String) As XLWorkbook
        Return New XLWorkbook(ruta)
    End Function

    Function Hojas(libro As XLWorkbook) As String()
        Return libro.Worksheets.Select(Function(h) h.Name).ToArray()
    End Function

    ''' <summary>The rows of a sheet under its header as "D I G H J" texts: código, origen, debe,
    ''' haber and, on the result sheets, the note of the run.</summary>
    Function Filas(libro As XLWorkbook, hoja As String) As List(Of String)
        Dim datos = libro.Worksheet(hoja)
        Dim ultima = If(datos.LastRowUsed(), datos.Row(1)).RowNumber()
        Return Enumerable.Range(2, ultima - 1).Select(
            Function(f) String.Join(" ", "DIGHJ".Select(Function(c) datos.Cell(c & f).GetFormattedString())).Trim()).ToList()
    End Function

    ''' <summary>The note (column J after the run) of the Conciliados row of that origin and amount.</summary>
    Function Nota(libro As XLWorkbook, origen As String, importe As Double) As String
        Dim fila = libro.Worksheet("Conciliados").RowsUsed().First(Function(r) r.Cell("I").GetString() = origen AndAlso (r.Cell("G").Value = importe OrElse r.Cell("H").Value = importe))
        Return fila.Cell("J").GetString()
    End Function

End Module

''' <summary>
''' Message boxes and dialogs are modal: while the host runs, this answers them on the same thread.
''' A message box is recorded and closed; the Parámetros dialog is handed to alAbrir.
''' </summary>
Friend Class Dialogos
    Implements IDisposable

    Public ReadOnly Mensajes As New List(Of String)
    Private ReadOnly reloj As New Timer With {.Interval = 50}

    Public Sub New(Optional alAbrir As Action(Of parametro) = Nothing)
        AddHandler reloj.Tick,
            Sub()
                For Each ventana In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToList()
                    If TypeOf ventana Is parametro Then
                        alAbrir(CType(ventana, parametro))
                    Else
                        Mensajes.Add(CStr(ventana.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(ventana)))
                        ventana.Close()
                    End If
                Next
            End Sub
        reloj.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        reloj.Dispose()
    End Sub
End Class
