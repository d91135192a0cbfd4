Public Class parametro

    ''' <summary>
    ''' Stores the ticked criteria and the tolerance text in My.Settings, saves them and closes.
    ''' </summary>
    Private Sub ButtonAceptar_Click(sender As Object, e As EventArgs) Handles ButtonAceptar.Click
        My.Settings.Check1 = CheckBox1.Checked
        My.Settings.Check2 = CheckBox2.Checked
        My.Settings.Check3 = CheckBox3.Checked
        My.Settings.Check4 = CheckBox4.Checked
        My.Settings.Check5 = CheckBox5.Checked
        My.Settings.Check6 = CheckBox6.Checked
        My.Settings.Check7 = CheckBox7.Checked
        My.Settings.Check8 = CheckBox8.Checked
        My.Settings.Check9 = CheckBox9.Checked
        My.Settings.Check10 = CheckBox10.Checked
        My.Settings.Text1 = TextBoxTolerancia.Text
        My.Settings.Save()
        Me.Close()
    End Sub

End Class
