''' <summary>
''' The progress window shown while Conciliar runs.
''' </summary>
Public Class Proceso

End Class
