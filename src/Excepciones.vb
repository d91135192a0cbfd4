Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The checks that stop a run, and the clean-up after a run that failed.
''' </summary>
Module Excepciones

    ''' <summary>
    ''' Names the first input sheet that the workbook lacks and stops the run (seguir = False).
    ''' </summary>
    Public Sub FaltaHojas()
        For Each nombre In {"Mayor Contable", "Extracto Bancario"}
            If Not ExisteHoja(nombre) Then
                MsgBox("Falta la hoja """ & nombre & """.", vbCritical, "Conciliar Banco")
                seguir = False
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' While the run goes on, names the first empty header cell of A1:I1 in either input sheet and
    ''' stops the run.
    ''' </summary>
    Public Sub FaltaEncabezados()
        While seguir = True
            For Each nombre In {"Mayor Contable", "Extracto Bancario"}
                Dim hoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets(nombre)
                For columna = 1 To 9
                    If hoja.Cells(1, columna).Value = Nothing Then
                        MsgBox("Falta el encabezado " & hoja.Cells(1, columna).Address(False, False) & " en la hoja """ & nombre & """.", vbCritical, "Conciliar Banco")
                        seguir = False
                        Exit Sub
                    End If
                Next
            Next
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Removes the result sheets that a failed run left half built.
    ''' </summary>
    Public Sub SiHayError()
        EliminarHoja("Conciliados")
        EliminarHoja("No Conciliados")
    End Sub

    ''' <summary>
    ''' Removes the report that a failed Reporte left half built.
    ''' </summary>
    Public Sub SiHayErrorReporte()
        EliminarHoja("Reporte")
    End Sub

    Public Function ExisteHoja(nombre As String) As Boolean
        For hoja = 1 To Globals.ThisWorkbook.Worksheets.Count
            If Globals.ThisWorkbook.Worksheets(hoja).Name = nombre Then Return True
        Next
        Return False
    End Function

    Public Sub EliminarHoja(nombre As String)
        If ExisteHoja(nombre) Then Globals.ThisWorkbook.Worksheets(nombre).Delete()
    End Sub

End Module
