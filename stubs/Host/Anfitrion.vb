' Host example, a stand-in for Excel starting the document: it does Excel's part and no more.
' It opens the workbook it is given, makes the document class over it, makes the ribbon and raises
' its Load, makes a named sheet active, clicks the ribbon buttons named on the command line in
' order, and saves the workbook as a user does before closing. Message boxes and dialogs show as
' windows, so a display is needed (Xvfb where there is none).
'
'   Host.exe LIBRO.xlsx [--hoja "NOMBRE"] [BOTON ...]
Imports Conciliar_Banco
Imports Microsoft.Office.Tools.Ribbon

Public Module Anfitrion

    <STAThread>
    Public Sub Main(args As String())
        Dim hoja As String = Nothing
        Dim botones As New List(Of String)
        For posicion = 1 To args.Length - 1
            If args(posicion) = "--hoja" Then
                posicion += 1
                hoja = args(posicion)
            Else
                botones.Add(args(posicion))
            End If
        Next
        Ejecutar(args(0), hoja, botones.ToArray())
    End Sub

    ''' <summary>Opens the workbook, loads the ribbon, activates hoja (when given), clicks the
    ''' buttons in order and saves.</summary>
    Public Sub Ejecutar(libro As String, hoja As String, ParamArray botones() As String)
        Dim documento As New ThisWorkbook(New Microsoft.Office.Tools.Excel.ApplicationFactory(), libro)
        Using cinta As New RibbonConciliar()
            cinta.RaiseLoad()
            If hoja IsNot Nothing Then documento.Worksheets(hoja).Activate()
            For Each boton In botones
                Dim controles = From pestana In cinta.Tabs From grupo In pestana.Groups From control In grupo.Items
                                Select botonesDe = If(TypeOf control Is RibbonGallery, CType(control, RibbonGallery).Buttons.Cast(Of RibbonControl), {control})
                                From encontrado In botonesDe Where encontrado.Name = boton Select encontrado
                CType(controles.Single(), RibbonButton).PerformClick()
            Next
        End Using
        documento.Save()
    End Sub

End Module
