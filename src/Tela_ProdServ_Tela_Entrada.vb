''' <summary>
''' Product/service screen variant whose log title names it the entry screen.
''' </summary>
Public Class Tela_ProdServ_Tela_Entrada
    Inherits Tela_ProdServ

    Public Overrides ReadOnly Property Titulo_Log As String
        Get
            Return "Tela Entrada"
        End Get
    End Property

End Class
