''' <summary>
''' The service order of the entry screen, opened for services or for parts (Tipo): the customer
''' is kept by key, code and name while the order is entered.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Lancamento
    Inherits Classe_Saida_Tela_Ordem_Servico

    ''' <summary>What the entry screen is opened for.</summary>
    Public Enum Enumerador_Tela_Ordem_Servico_Lancamento
        Serviços
        Produtos
    End Enum

    Public Sub New()
        Me.New(Enumerador_Tela_Ordem_Servico_Lancamento.Serviços)
    End Sub

    Public Sub New(Tipo As Enumerador_Tela_Ordem_Servico_Lancamento)
        MyBase.New()
        Me.Tipo = Tipo
    End Sub

    Public ReadOnly Property Tipo As Enumerador_Tela_Ordem_Servico_Lancamento

    ''' <summary>The settings of the screen.</summary>
    Public Shadows ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento)
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
    End Function

End Class
