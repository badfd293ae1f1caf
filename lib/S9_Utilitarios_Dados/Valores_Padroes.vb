Imports S9_Ambiente

''' <summary>
''' Values the report screens read by their own names: the report chosen to print and the specific reports of the
''' installation (nothing chooses either, so the standard report is printed), and the product settings' free searches
''' (Ambiente.Configuracao_Produto): whether any of them is used and each one's use and label.
''' </summary>
Public NotInheritable Class Valores_Padroes

    ''' <summary>The name of the report chosen to print; empty: the standard report.</summary>
    Public Shared Property NOME_RELATORIO_SELECIONADO As String = ""

    ''' <summary>The specific reports of the installation; Nothing: none.</summary>
    Public Shared Property Classe_Global_Relatorios_Especificos As Object

    ''' <summary>Any of the three free searches is used.</summary>
    Public Shared ReadOnly Property USAR_PESQUISAS As Boolean
        Get
            Return USAR_PESQUISA1 OrElse USAR_PESQUISA2 OrElse USAR_PESQUISA3
        End Get
    End Property

    Public Shared ReadOnly Property USAR_PESQUISA1 As Boolean
        Get
            Return Ambiente.Configuracao_Produto.USAR_PESQUISA1
        End Get
    End Property

    Public Shared ReadOnly Property USAR_PESQUISA2 As Boolean
        Get
            Return Ambiente.Configuracao_Produto.USAR_PESQUISA2
        End Get
    End Property

    Public Shared ReadOnly Property USAR_PESQUISA3 As Boolean
        Get
            Return Ambiente.Configuracao_Produto.USAR_PESQUISA3
        End Get
    End Property

    Public Shared ReadOnly Property PESQUISA_1 As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_1
        End Get
    End Property

    Public Shared ReadOnly Property PESQUISA_2 As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_2
        End Get
    End Property

    Public Shared ReadOnly Property PESQUISA_3 As String
        Get
            Return Ambiente.Configuracao_Produto.PESQUISA_3
        End Get
    End Property

End Class
