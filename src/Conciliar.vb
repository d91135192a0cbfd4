' Copies the ten check box states of the parametro form into the parametro1 to parametro10
' variables and reads the tolerance from TextBoxTolerancia, using zero when it is empty.
Partial Module Conciliar
    Public Sub Valor_Parametros()
        'Asignación de Variables de Parametros
        parametro1 = parametro.CheckBox1.Checked
        parametro2 = parametro.CheckBox2.Checked
        parametro3 = parametro.CheckBox3.Checked
        parametro4 = parametro.CheckBox4.Checked
        parametro5 = parametro.CheckBox5.Checked
        parametro6 = parametro.CheckBox6.Checked
        parametro7 = parametro.CheckBox7.Checked
        parametro8 = parametro.CheckBox8.Checked
        parametro9 = parametro.CheckBox9.Checked
        parametro10 = parametro.CheckBox10.Checked
        ' Only exactly empty text becomes zero; spaces or non-numeric text reach Double.Parse,
        ' which throws.
        If parametro.TextBoxTolerancia.Text = "" Then
            ValorTolerancia = 0
        Else
            ValorTolerancia = formula.Round(Double.Parse(parametro.TextBoxTolerancia.Text), 2)
        End If
    End Sub
End Module
