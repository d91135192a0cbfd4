Partial Module PrepararLibro

    ''' <summary>
    ''' Removes the AutoFilter of the active sheet, so that every row is seen.
    ''' </summary>
    Public Sub FiltrosFilas()
        While seguir = True
            Globals.ThisWorkbook.ActiveSheet.AutoFilterMode = False
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Prepares the workbook for another reconciliation: the result sheets go and both input sheets
    ''' keep only their headers. "Mayor Contable" is left active.
    ''' </summary>
    Public Sub LimpiarLibro()
        seguir = True
        While seguir = True
            Call Conciliar.Inicio()
            Globals.ThisWorkbook.Worksheets("Extracto Bancario").Activate()
            LimpiarHoja()
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Activate()
            LimpiarHoja()
            Exit While
        End While
    End Sub

End Module
