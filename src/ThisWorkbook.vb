''' <summary>
''' The document class: the workbook that this add-in customizes. Opening it makes it the workbook
''' that Globals hands to the rest of the code.
''' </summary>
Public Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal fileName As String)
        MyBase.New(fileName)
        Globals.Factory = factory
        Globals.ThisWorkbook = Me
    End Sub

End Class

''' <summary>
''' The open document and the factory of the Office tools, for the code of the add-in.
''' </summary>
Friend NotInheritable Class Globals

    Friend Shared Property ThisWorkbook As ThisWorkbook

    Friend Shared Property Factory As Microsoft.Office.Tools.Excel.ApplicationFactory

End Class
