Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The ribbon's images, embedded from the Resources folder. They are blank placeholders.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private Function Imagen(nombre As String) As Global.System.Drawing.Bitmap
            Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Conciliar_Banco." & nombre & ".png"))
        End Function

        Friend ReadOnly Property Llaves() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("Llaves")
            End Get
        End Property

        Friend ReadOnly Property CheckBox() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("CheckBox")
            End Get
        End Property

        Friend ReadOnly Property Engranajes() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("Engranajes")
            End Get
        End Property

        Friend ReadOnly Property BankIcon() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("BankIcon")
            End Get
        End Property

    End Module

End Namespace
