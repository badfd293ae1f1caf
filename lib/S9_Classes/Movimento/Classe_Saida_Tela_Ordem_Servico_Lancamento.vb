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

    ''' <summary>The customer's key; setting it makes him the order's customer.</summary>
    Public Property Ordem_Cli_For As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem_Cli_For)
        End Get
        Set(value As Integer)
            If Linha IsNot Nothing Then Linha.Ordem_Cli_For = value
            Envia_Propriedade_Alterada("Ordem_Cli_For")
        End Set
    End Property

    Public Property Codigo_Cli_For As Long

    Public Property Nome_Cli_For As String = ""

End Class
