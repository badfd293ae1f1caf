Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the service order screens: an exit movement whose items are the services done
''' and the parts used.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Ordem_Servico)

    Public Sub New()
        MyBase.New(Telas_Movimento.Saida_Servico, New Classe_Movimento_Item_Saida_Tela_Ordem_Servico)
    End Sub

    ''' <summary>The filters of the service order search.</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Movimento
        Get
            Return Controlador_Filtros
        End Get
    End Property

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

End Class
