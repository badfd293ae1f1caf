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

End Class
