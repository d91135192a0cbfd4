' Stand-in for the Office tools runtime (Microsoft.Office.Tools.Excel, Microsoft.Office.Tools.Ribbon)
' and Microsoft.Office.Core, not the runtime itself: the document base class over the stand-in
' workbook, and the ribbon controls that the add-in builds, with the calls a host makes to load the
' ribbon and click its buttons.
Imports System.ComponentModel
Imports System.Drawing
Imports ClosedXML.Excel

Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

End Namespace

Namespace Microsoft.Office.Tools.Excel

    ''' <summary>The document: the .xlsx file opened in the stand-in Excel.</summary>
    Public Class WorkbookBase
        Private ReadOnly ruta As String

        Public Sub New(fileName As String)
            ruta = fileName
            Application = New Interop.Excel.Application(New XLWorkbook(fileName))
            Worksheets = New Interop.Excel.Sheets(Application)
        End Sub

        Public ReadOnly Property Application As Interop.Excel.Application
        Public ReadOnly Property Worksheets As Interop.Excel.Sheets

        Public ReadOnly Property Sheets As Interop.Excel.Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Application.Active
            End Get
        End Property

        Public Sub Activate()
        End Sub

        ''' <summary>Writes the workbook to its file; the active sheet is the one that opens next time.</summary>
        Public Sub Save()
            For Each hoja In Application.Book.Worksheets
                hoja.TabActive = hoja Is Application.Active.Sheet
                hoja.TabSelected = hoja.TabActive
            Next
            Application.Book.SaveAs(ruta)
        End Sub
    End Class

    Public Class ApplicationFactory
        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return New Ribbon.RibbonFactory()
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonGallery() As RibbonGallery
            Return New RibbonGallery()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    ''' <summary>What every ribbon part has: a name, a label and the layout calls of the designer.</summary>
    Public MustInherit Class RibbonComponent
        Inherits Component

        Public Property Name As String
        Public Property Label As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(Optional performLayout As Boolean = True)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent

        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property ControlSize As Core.RibbonControlSize
        Public Property Image As Image
        Public Property ShowImage As Boolean
        Public Property ScreenTip As String
        Public Property SuperTip As String
    End Class

    ''' <summary>The ribbon: its tabs, and the Load that the host raises once the document is open.</summary>
    Public MustInherit Class RibbonBase
        Inherits RibbonComponent

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property RibbonType As String

        Public Event Load As EventHandler(Of RibbonUIEventArgs)

        Public Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent

        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent

        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonGallery
        Inherits RibbonControl

        Public ReadOnly Property Buttons As New List(Of RibbonButton)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl

        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class

End Namespace
