Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the service order maintenance screen (follow-up, closing and delivery of the
''' orders): those of the service order screens, as its panels set and read them, and the exit
''' operation of the sale made from an order (ORDEM_OPERACAO_SAIDA_OS).
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
    Inherits Classe_Saida_Tela_Ordem_Servico_Configuracoes

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>The exit operation of the sale made from an order (none: the sale's own default).</summary>
    Public ReadOnly Property Detalhe_Operacao_Saida As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            Return Detalhe_Campo(Of Operacoes)("ORDEM_OPERACAO_SAIDA_OS")
        End Get
    End Property

End Class
