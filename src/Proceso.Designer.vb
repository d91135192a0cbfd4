<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Proceso
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelProceso = New System.Windows.Forms.Label()
        Me.ProgressBarProceso = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'LabelProceso
        '
        Me.LabelProceso.AutoSize = True
        Me.LabelProceso.Location = New System.Drawing.Point(12, 12)
        Me.LabelProceso.Name = "LabelProceso"
        Me.LabelProceso.Text = "Conciliando, espere por favor..."
        '
        'ProgressBarProceso
        '
        Me.ProgressBarProceso.Location = New System.Drawing.Point(12, 36)
        Me.ProgressBarProceso.Name = "ProgressBarProceso"
        Me.ProgressBarProceso.Size = New System.Drawing.Size(296, 20)
        Me.ProgressBarProceso.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'Proceso
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 68)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelProceso)
        Me.Controls.Add(Me.ProgressBarProceso)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Proceso"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Conciliar Banco"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelProceso As System.Windows.Forms.Label
    Friend WithEvents ProgressBarProceso As System.Windows.Forms.ProgressBar
End Class
