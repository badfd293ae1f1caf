Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the purchase (entry) screen. Somente_Busca makes a controller used only to
''' search and read movements (to copy or import their items), not to enter one.
''' </summary>
Public Class Classe_Movimento_Entrada_Tela_Entrada
    Inherits Classe_Movimento(Of Movimento_Item_Entrada, Classe_Movimento_Item_Entrada_Tela_Entrada)

    Private ReadOnly _Somente_Busca As Boolean

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Somente_Busca As Boolean)
        MyBase.New(Telas_Movimento.Entrada, New Classe_Movimento_Item_Entrada_Tela_Entrada)
        _Somente_Busca = Somente_Busca
    End Sub

    ''' <summary>True for a controller used only to search movements.</summary>
    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Configuracoes_Tela_Entrada
    End Function

    Protected Overrides Function Criar_Permissoes() As Classe_Movimento_Saidas_Permissoes_Func
        Return New Classe_movimento_Entrada_Permissoes_Func
    End Function

    ''' <summary>The current employee's permissions on the purchase screen.</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_movimento_Entrada_Permissoes_Func
        Get
            Return DirectCast(Permissoes_Movimento, Classe_movimento_Entrada_Permissoes_Func)
        End Get
    End Property

    Private _Controlador_Formas_Recebimento_Pagamento_Frete As Classe_Formas_Recebimento_Pagamento_v2

    ''' <summary>
    ''' The payment of the freight paid apart from the purchase (Linha.Frete_Valor_Separado_Somado):
    ''' a payable to the carrier of the delivery, kept apart from the purchase's own payment.
    ''' </summary>
    Public ReadOnly Property Controlador_Formas_Recebimento_Pagamento_Frete As Classe_Formas_Recebimento_Pagamento_v2
        Get
            If _Controlador_Formas_Recebimento_Pagamento_Frete Is Nothing Then
                Dim Transportadora = If(Controlador_Movimento_Entrega.Linha Is Nothing, 0, Controlador_Movimento_Entrega.Linha.Ordem_Transportadora)
                _Controlador_Formas_Recebimento_Pagamento_Frete = New Classe_Formas_Recebimento_Pagamento_v2(
                    Financeiro.Pagar_Receber.Pagar, Financeiro.Tela_De_Origem.Entradas, Transportadora,
                    If(Linha Is Nothing, 0, Linha.Ordem_Filial), If(Linha Is Nothing, 0D, Linha.Frete_Valor_Separado_Somado))
            End If
            Return _Controlador_Formas_Recebimento_Pagamento_Frete
        End Get
    End Property

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Entrada
        End Get
    End Property

    ''' <summary>Whether the entry is the return of a simple exchange (made by Classe_Entrada_Tela_Troca_Simplificada).</summary>
    Public Overridable Function Entrada_Geraada_Atraves_Troca_Simplificada() As Boolean
        Return False
    End Function

End Class
