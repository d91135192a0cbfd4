Imports ClosedXML.Excel

''' <summary>
''' Conciliar (ButtonConciliar): the whole job, then the rules it rests on.
''' </summary>
Public Class ConciliarTests

    Private Shared ReadOnly Mayor As Object()() = {
        Movimiento("2026-11-02", 100, "R1", 500, 0, 500),
        Movimiento("2026-11-03", 200, "R2", 0, 120, 380),
        Movimiento("2026-11-04", 300, "R3", 75.25, 0, 455.25),
        Movimiento("2026-11-06", 400, "R4", 60, 0, 515.25),
        Movimiento("2026-11-06", 400, "R4", 40, 0, 555.25),
        Movimiento("2026-11-07", 500, "R5", 0, 33, 522.25)}

    Private Shared ReadOnly Extracto As Object()() = {
        Movimiento("2026-11-02", 100, "R1", 0, 500, 500),
        Movimiento("2026-11-05", 200, "R2", 120, 0, 380),
        Movimiento("2026-11-04", 300, "R3", 0, 75, 455),
        Movimiento("2026-11-06", 400, "R4", 0, 100, 555),
        Movimiento("2026-11-08", 600, "R6", 12, 0, 543)}

    <Fact>
    Public Sub ConciliarBuildsPairsAndTheRowsLeftOver()
        Ajustes("0.50", 1, 2, 9)
        Dim ruta = NuevoLibro(Mayor, Extracto)

        Dim mensajes = Ejecutar(ruta, Nothing, "ButtonConciliar")

        Assert.Equal({"Proceso Terminado."}, mensajes)
        Using libro = Abrir(ruta)
            For Each hoja In libro.Worksheets
                Console.WriteLine("== " & hoja.Name)
                For Each fila In hoja.RowsUsed()
                    Console.WriteLine(String.Join(" | ", fila.Cells(1, 15).Select(Function(c) c.GetFormattedString() & If(c.HasHyperlink, "->" & c.GetHyperlink().InternalAddress, ""))))
                Next
            Next
        End Using
    End Sub

End Class
