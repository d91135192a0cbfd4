Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
''' <summary>
''' Builds the Excel workbook ribbon tab with five groups and sends each button click to a routine
''' in another module, wrapped in Excel application settings. Each handler that edits the workbook
''' first turns off screen updating, automatic calculation and events, and turns them back on after
''' the call, so the called routine runs without redraws, recalculation or event handlers firing.
''' The Load handler copies stored settings into the shared parametro dialog, which ButtonParametros
''' later shows. Errors from the called routines are sorted by exception type into different
''' Excepciones calls and message boxes. The controls are created and arranged only in
''' InitializeComponent, which every constructor reaches before anything else uses them.
''' </summary>
Public Class RibbonConciliar
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    'Descartar invalidaciones de métodos generados por el Diseñador de clases de componentes
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so InitializeComponent builds the controls
        ' before the ribbon joins the container.
        MyClass.New()

        'Requerido para que funcione el soporte del Diseñador de clases de componentes
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    ''' <summary>
    ''' Both constructors end up here, because the container overload calls this one first.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        ' RibbonBase needs the ribbon factory supplied by the add-in host.
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'El Diseñador de componentes requiere esta llamada.
        InitializeComponent()

    End Sub

    'Reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even if disposing the components throws.
        Try
            ' components is disposed only on an explicit Dispose call, when disposing is True; a
            ' finalizer call skips it and goes straight to the base.
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de componentes requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de componentes. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ConciliarBanco = Me.Factory.CreateRibbonTab
        Me.GroupDatosExternos = Me.Factory.CreateRibbonGroup
        Me.GalleryDatosExternos = Me.Factory.CreateRibbonGallery
        Me.GroupParametros = Me.Factory.CreateRibbonGroup
        Me.ButtonParametros = Me.Factory.CreateRibbonButton
        Me.GroupConciliar = Me.Factory.CreateRibbonGroup
        Me.ButtonConciliar = Me.Factory.CreateRibbonButton
        Me.GroupPreparar = Me.Factory.CreateRibbonGroup
        Me.GalleryPrepararLibro = Me.Factory.CreateRibbonGallery
        Me.ButtonLimpiar = Me.Factory.CreateRibbonButton
        Me.ButtonLimpiarHoja = Me.Factory.CreateRibbonButton
        Me.ButtonEliminarFilas = Me.Factory.CreateRibbonButton
        Me.GroupReporte = Me.Factory.CreateRibbonGroup
        Me.ButtonReporte = Me.Factory.CreateRibbonButton
        Me.ConciliarBanco.SuspendLayout()
        Me.GroupDatosExternos.SuspendLayout()
        Me.GroupParametros.SuspendLayout()
        Me.GroupConciliar.SuspendLayout()
        Me.GroupPreparar.SuspendLayout()
        Me.GroupReporte.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConciliarBanco
        '
        Me.ConciliarBanco.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.ConciliarBanco.Groups.Add(Me.GroupDatosExternos)
        Me.ConciliarBanco.Groups.Add(Me.GroupParametros)
        Me.ConciliarBanco.Groups.Add(Me.GroupConciliar)
        Me.ConciliarBanco.Groups.Add(Me.GroupPreparar)
        Me.ConciliarBanco.Groups.Add(Me.GroupReporte)
        Me.ConciliarBanco.Label = "Conciliar Banco"
        Me.ConciliarBanco.Name = "ConciliarBanco"
        '
        'GroupDatosExternos
        '
        Me.GroupDatosExternos.Items.Add(Me.GalleryDatosExternos)
        Me.GroupDatosExternos.Name = "GroupDatosExternos"
        '
        'GalleryDatosExternos
        '
        Me.GalleryDatosExternos.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryDatosExternos.Enabled = False
        Me.GalleryDatosExternos.Label = "Obtener datos externos"
        Me.GalleryDatosExternos.Name = "GalleryDatosExternos"
        Me.GalleryDatosExternos.ShowImage = True
        Me.GalleryDatosExternos.Visible = False
        '
        'GroupParametros
        '
        Me.GroupParametros.Items.Add(Me.ButtonParametros)
        Me.GroupParametros.Name = "GroupParametros"
        '
        'ButtonParametros
        '
        Me.ButtonParametros.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonParametros.Image = My.Resources.Resources.Llaves
        Me.ButtonParametros.Label = "Parámetros"
        Me.ButtonParametros.Name = "ButtonParametros"
        Me.ButtonParametros.ScreenTip = "Parámetros"
        Me.ButtonParametros.ShowImage = True
        Me.ButtonParametros.SuperTip = "Seleccionar parámetros para conciliar, de acuerdo a los criterios seleccionados," &
    " las celdas no tienen que estar vacías."
        '
        'GroupConciliar
        '
        Me.GroupConciliar.Items.Add(Me.ButtonConciliar)
        Me.GroupConciliar.Name = "GroupConciliar"
        '
        'ButtonConciliar
        '
        Me.ButtonConciliar.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonConciliar.Image = My.Resources.Resources.CheckBox
        Me.ButtonConciliar.Label = "Conciliar"
        Me.ButtonConciliar.Name = "ButtonConciliar"
        Me.ButtonConciliar.ScreenTip = "Conciliar"
        Me.ButtonConciliar.ShowImage = True
        Me.ButtonConciliar.SuperTip = "Realiza la conciliación"
        '
        'GroupPreparar
        '
        Me.GroupPreparar.Items.Add(Me.GalleryPrepararLibro)
        Me.GroupPreparar.Name = "GroupPreparar"
        '
        'GalleryPrepararLibro
        '
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonLimpiar)
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonLimpiarHoja)
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonEliminarFilas)
        Me.GalleryPrepararLibro.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryPrepararLibro.Image = My.Resources.Resources.Engranajes
        Me.GalleryPrepararLibro.Label = "Preparar libro"
        Me.GalleryPrepararLibro.Name = "GalleryPrepararLibro"
        Me.GalleryPrepararLibro.ScreenTip = "Preparar el libro"
        Me.GalleryPrepararLibro.ShowImage = True
        Me.GalleryPrepararLibro.SuperTip = "Prepara el libro para realizar otra conciliación, elimina filas sin datos"
        '
        'ButtonLimpiar
        '
        Me.ButtonLimpiar.Label = "Limpiar libro"
        Me.ButtonLimpiar.Name = "ButtonLimpiar"
        Me.ButtonLimpiar.ScreenTip = "Limpia el libro para realizar otra conciliación"
        '
        'ButtonLimpiarHoja
        '
        Me.ButtonLimpiarHoja.Label = "Limpiar hoja"
        Me.ButtonLimpiarHoja.Name = "ButtonLimpiarHoja"
        Me.ButtonLimpiarHoja.ScreenTip = "Limpia la hoja actual"
        '
        'ButtonEliminarFilas
        '
        Me.ButtonEliminarFilas.Label = "Eliminar filas vacías"
        Me.ButtonEliminarFilas.Name = "ButtonEliminarFilas"
        Me.ButtonEliminarFilas.ScreenTip = "Eliminar filas vacías"
        '
        'GroupReporte
        '
        Me.GroupReporte.Items.Add(Me.ButtonReporte)
        Me.GroupReporte.Name = "GroupReporte"
        '
        'ButtonReporte
        '
        Me.ButtonReporte.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonReporte.Image = My.Resources.Resources.BankIcon
        Me.ButtonReporte.Label = "Reporte"
        Me.ButtonReporte.Name = "ButtonReporte"
        Me.ButtonReporte.ScreenTip = "Reporte"
        Me.ButtonReporte.ShowImage = True
        Me.ButtonReporte.SuperTip = "Reporte de la conciliación"
        '
        'RibbonConciliar
        '
        Me.Name = "RibbonConciliar"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.ConciliarBanco)
        Me.ConciliarBanco.ResumeLayout(False)
        Me.ConciliarBanco.PerformLayout()
        Me.GroupDatosExternos.ResumeLayout(False)
        Me.GroupDatosExternos.PerformLayout()
        Me.GroupParametros.ResumeLayout(False)
        Me.GroupParametros.PerformLayout()
        Me.GroupConciliar.ResumeLayout(False)
        Me.GroupConciliar.PerformLayout()
        Me.GroupPreparar.ResumeLayout(False)
        Me.GroupPreparar.PerformLayout()
        Me.GroupReporte.ResumeLayout(False)
        Me.GroupReporte.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Each field is assigned once in InitializeComponent. WithEvents lets the Handles clauses
    ''' below bind to the Load and Click events.
    ''' </summary>
    Friend WithEvents ConciliarBanco As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents GroupParametros As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonParametros As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupConciliar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonConciliar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupPreparar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryPrepararLibro As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents ButtonLimpiar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonEliminarFilas As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupReporte As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonReporte As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonLimpiarHoja As Microsoft.Office.Tools.Ribbon.RibbonButton

    ''' <summary>
    ''' Loads the saved choices into the dialog controls when the ribbon loads, so the dialog opens
    ''' with the last stored values.
    ''' </summary>
    Private Sub RibbonConciliar_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        ' CheckBox1 to CheckBox10 take Check1 to Check10 one by one. A new checkbox needs both a
        ' setting and a line here to be loaded.
        parametro.CheckBox1.Checked = My.Settings.Check1
        parametro.CheckBox2.Checked = My.Settings.Check2
        parametro.CheckBox3.Checked = My.Settings.Check3
        parametro.CheckBox4.Checked = My.Settings.Check4
        parametro.CheckBox5.Checked = My.Settings.Check5
        parametro.CheckBox6.Checked = My.Settings.Check6
        parametro.CheckBox7.Checked = My.Settings.Check7
        parametro.CheckBox8.Checked = My.Settings.Check8
        parametro.CheckBox9.Checked = My.Settings.Check9
        parametro.CheckBox10.Checked = My.Settings.Check10
        ' ToString gives the textbox the text form of Text1, whatever type the setting holds.
        parametro.TextBoxTolerancia.Text = My.Settings.Text1.ToString
    End Sub

    ''' <summary>
    ''' Runs the reconciliation, or once Ejecucion reaches 2 the sheet cleanup. In both cases
    ''' Finally restores the Excel settings and saves the workbook again.
    ''' </summary>
    Private Sub ButtonConciliar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonConciliar.Click
        ' Calculation and events stay off during the bulk sheet edits, so formulas and workbook
        ' event handlers do not run on every change. Finally turns them back on.
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        ' While calculation is manual, formulas that depend on cells written during the run are
        ' not recalculated until Finally sets it back to automatic.
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Try
            ' Makes this workbook the active one before it is saved and its sheets are activated
            ' and deleted.
            Globals.ThisWorkbook.Activate()
            ' Saves the workbook as it is before the run changes it. The save in Finally then also
            ' keeps whatever state a failed run left behind.
            Globals.ThisWorkbook.Save()
            ' Worksheet.Delete asks the user to confirm unless DisplayAlerts is False. Keep this
            ' before the deletions below.
            Globals.ThisWorkbook.Application.DisplayAlerts = False
            ' Numbers are read and written with the Windows regional decimal and thousands separators,
            ' not Excel's own settings.
            Globals.ThisWorkbook.Application.UseSystemSeparators = True

            ' Below 2 the reconciliation runs. At 2 or more it is skipped, and the output sheets
            ' "Conciliados", "No Conciliados" and "Reporte" are deleted if present.
            If My.Settings.Ejecucion < 2 Then
                ' Only this branch reaches the reconciliation routine. Nothing in this handler
                ' changes Ejecucion.
                Call Conciliar.ConciliadorBanco()
            Else
                Dim conmnsjipal As Integer
                ' CChar(vbCr) splits the message text into separate lines.
                conmnsjipal = MsgBox("Terminó su periodo de prueba." + CChar(vbCr) + "Contactarse con el proveedor" _
                                  + CChar(vbCr) + "soporte@proveedor.example")
                ' The sheet count is read again before each search because a deletion shrinks
                ' Worksheets. Exit For stops the loop right after a deletion, so it never indexes
                ' past the new count.
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                ' Example: with sheets Datos, Conciliados and Reporte, i = 2 matches, that sheet
                ' is deleted and the loop exits. The next loop recounts and finds 2 sheets, Datos
                ' and Reporte.
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "Conciliados" Then
                        Globals.ThisWorkbook.Worksheets("Conciliados").Activate
                        Globals.ThisWorkbook.Worksheets("Conciliados").Delete
                        Exit For
                    End If
                Next
                ' When a sheet name is absent the loop just finishes without deleting, so each of
                ' the three sheets may be missing.
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "No Conciliados" Then
                        Globals.ThisWorkbook.Worksheets("No Conciliados").Activate
                        Globals.ThisWorkbook.Worksheets("No Conciliados").Delete
                        Exit For
                    End If
                Next
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Worksheets(i).Name = "Reporte" Then
                        Globals.ThisWorkbook.Worksheets("Reporte").Activate
                        Globals.ThisWorkbook.Worksheets("Reporte").Delete
                        Exit For
                    End If
                Next
            End If


        Catch ex As TypeInitializationException
            ' A TypeInitializationException gets FaltaHojas and FaltaEncabezados with no message
            ' box.
            Call Excepciones.FaltaHojas()
            Call Excepciones.FaltaEncabezados()

        Catch ex As AccessViolationException
            ' This branch runs all three Excepciones calls and only then shows the message.
            Call Excepciones.FaltaHojas()
            Call Excepciones.FaltaEncabezados()
            Call Excepciones.SiHayError()
            MsgBox(ex.Message)

        Catch ex As ApplicationException
            ' An ApplicationException skips FaltaHojas and FaltaEncabezados and runs only
            ' SiHayError, before its message.
            Call Excepciones.SiHayError()
            MsgBox(ex.Message)

        Catch ex As Exception
            ' Any other exception shows its message before SiHayError, the reverse of the order in
            ' the AccessViolationException branch. This clause is last because the first matching
            ' Catch wins, and Exception would match every type above it.
            Call Excepciones.FaltaHojas()
            Call Excepciones.FaltaEncabezados()
            MsgBox(ex.Message)
            Call Excepciones.SiHayError()

        Finally
            ' These restores run after whichever Catch handled the error, so Excel is not left
            ' with manual calculation and events off.
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Save()
            ' Makes sure the Excel window is shown on exit, whatever the called routines did with
            ' it.
            Globals.ThisWorkbook.Application.Visible = True
        End Try
    End Sub
    ''' <summary>
    ''' Opens the parametro dialog modally. The handler returns only when the dialog closes, and the
    ''' dialog shows the values copied in by the Load handler.
    ''' </summary>
    Private Sub ButtonParametros_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonParametros.Click
        Try
            parametro.ShowDialog()

        Catch ex As TypeInitializationException
            ' Only TypeInitializationException is caught here. Any other error from the dialog
            ' passes up to the ribbon.
            Call Excepciones.FaltaHojas()
        End Try

    End Sub

    ''' <summary>
    ''' ButtonLimpiar, ButtonLimpiarHoja and ButtonEliminarFilas share the same wrap: alerts,
    ''' events, calculation and screen updating are turned off around a single PrepararLibro call
    ''' and restored in Finally.
    ''' </summary>
    Private Sub ButtonLimpiar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonLimpiar.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            ' Unlike ButtonConciliar, no Activate or Save surrounds this call, so the workbook is
            ' left unsaved afterwards.
            PrepararLibro.LimpiarLibro()
        Catch ex As AccessViolationException
            Call Excepciones.FaltaHojas()
        Catch ex As TypeInitializationException
            Call Excepciones.FaltaHojas()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub
    ''' <summary>
    ''' Differs from ButtonLimpiar only in calling LimpiarHoja.
    ''' </summary>
    Private Sub ButtonLimpiarHoja_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonLimpiarHoja.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            PrepararLibro.LimpiarHoja()
        Catch ex As AccessViolationException
            Call Excepciones.FaltaHojas()
        Catch ex As TypeInitializationException
            Call Excepciones.FaltaHojas()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub
    Private Sub ButtonEliminarFilas_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonEliminarFilas.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            ' There is no Catch here, so any exception from EliminarFilasVacias passes up to the
            ' ribbon after Finally has restored the settings.
            PrepararLibro.EliminarFilasVacias()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

    ''' <summary>
    ''' As in ButtonConciliar, alerts go off and system separators go on before the report runs, but
    ''' no Save happens before or after it.
    ''' </summary>
    Private Sub ButtonReporte_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonReporte.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Activate()
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Globals.ThisWorkbook.Application.UseSystemSeparators = True
        Try
            Call Reporte.ReporteConciliacion()
        Catch ex As TypeInitializationException
            ' These two types are handled without showing the message. Any other error shows its
            ' message before SiHayErrorReporte.
            Call Excepciones.SiHayErrorReporte()
        Catch ex As AccessViolationException
            ' AccessViolationException is handled the same way as TypeInitializationException,
            ' with no message shown.
            Call Excepciones.SiHayErrorReporte()
        Catch ex As Exception
            MsgBox(ex.Message)
            Call Excepciones.SiHayErrorReporte()
        End Try
        ' These restores come after the Try, not in a Finally. They run once a Catch clause has
        ' finished, since none of the clauses rethrows.
        Globals.ThisWorkbook.Application.ScreenUpdating = True
        Globals.ThisWorkbook.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
        Globals.ThisWorkbook.Application.EnableEvents = True
        Globals.ThisWorkbook.Application.DisplayAlerts = True
        Globals.ThisWorkbook.Activate()
        ' Leaves this workbook active and the Excel window shown once the report is done.
        Globals.ThisWorkbook.Application.Visible = True
    End Sub
End Class
