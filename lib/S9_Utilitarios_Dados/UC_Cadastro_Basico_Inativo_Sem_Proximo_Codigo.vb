''' <summary>
''' The basic register where each new row's code is typed (Novo does not fill the next code).
''' </summary>
Public Class UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo
    Inherits UC_Cadastro_Basico_Inativo

    Protected Overrides ReadOnly Property Usa_Proximo_Codigo As Boolean
        Get
            Return False
        End Get
    End Property

End Class
