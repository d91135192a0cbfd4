''' <summary>
''' The ribbon's Load and the Parámetros button.
''' </summary>
Public Class CintaTests

    ''' <summary>
    ''' Ajustes ticks only criteria 3 and 10 and stores the tolerance "1.25". The test then checks
    ''' that exactly these values reach the dialog's controls.
    ''' </summary>
    <Fact>
    Public Sub RibbonLoadPutsTheSavedChoicesIntoTheDialog()
        Ajustes("1.25", 3, 10)

        ' No button names are passed, so the host only starts on an empty workbook. The dialog is
        ' then read from the default form instance without being shown.
        Ejecutar(NuevoLibro({}, {}), Nothing)

        Dim dialogo = Conciliar_Banco.My.MyProject.Forms.parametro
        Dim casillas = {dialogo.CheckBox1, dialogo.CheckBox2, dialogo.CheckBox3, dialogo.CheckBox4, dialogo.CheckBox5,
                        dialogo.CheckBox6, dialogo.CheckBox7, dialogo.CheckBox8, dialogo.CheckBox9, dialogo.CheckBox10}
        ' Box k sits at index k − 1, so the expected {3, 10} names the ticked boxes by their
        ' numbers.
        Assert.Equal({3, 10}, Enumerable.Range(1, 10).Where(Function(k) casillas(k - 1).Checked))
        Assert.Equal("1.25", dialogo.TextBoxTolerancia.Text)
    End Sub

    <Fact>
    Public Sub ParametrosStoresWhatWasTickedAndTyped()
        ' Only box 1 starts ticked, so the later {2, 8} proves an unticked box is saved as False
        ' too.
        Ajustes("0", 1)
        ' The timer hands the modal parametro form to this callback instead of closing it. The
        ' callback changes the boxes and the tolerance, then presses Aceptar to close the dialog.
        Using dialogos As New Dialogos(
            Sub(dialogo)
                dialogo.CheckBox1.Checked = False
                dialogo.CheckBox2.Checked = True
                dialogo.CheckBox8.Checked = True
                dialogo.TextBoxTolerancia.Text = "0.50"
                dialogo.ButtonAceptar.PerformClick()
            End Sub)
            ' ButtonParametros is the only button pressed, so no message box is expected.
            Host.Anfitrion.Ejecutar(NuevoLibro({}, {}), Nothing, "ButtonParametros")
        End Using

        Dim ajuste = Conciliar_Banco.My.MySettings.Default
        ' Reload rereads the stored settings, so the asserts see what Aceptar saved and not only
        ' what sits in memory.
        ajuste.Reload()
        Assert.Equal({2, 8}, Enumerable.Range(1, 10).Where(Function(k) CBool(ajuste("Check" & k))))
        Assert.Equal("0.50", ajuste.Text1)
    End Sub

End Class
