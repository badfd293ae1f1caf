Imports S9_Classe_Dados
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

    ''' <summary>The settings of the purchase screen.</summary>
    Public ReadOnly Property Configuracao As Classe_Configuracoes_Tela_Entrada
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Configuracoes_Tela_Entrada)
        End Get
    End Property

    Private _Controlador_Custo_Venda As Classe_Tela_Calculo_Custo_Venda_Entrada

    ''' <summary>The cost and sale calculation of the purchase's items.</summary>
    Public ReadOnly Property Controlador_Custo_Venda As Classe_Tela_Calculo_Custo_Venda_Entrada
        Get
            If _Controlador_Custo_Venda Is Nothing Then _Controlador_Custo_Venda = New Classe_Tela_Calculo_Custo_Venda_Entrada(Me)
            Return _Controlador_Custo_Venda
        End Get
    End Property

#Region "Copiar"
    ''' <summary>
    ''' What copying an entry gave: the new entry's controller (Movimento), and Falha when the copy is not
    ''' whole: the source no longer exists (no Movimento), the operation was refused or items were left out
    ''' (listed with why).
    ''' </summary>
    Public Class Retorno_Copia_Entrada
        Public Property Movimento As Classe_Movimento_Entrada_Tela_Entrada
        Public Property Falha As Boolean
        Public Property Lista_Itens_Nao_Adicionados As New Dictionary(Of Movimento_Item, Exception)
    End Class

    ''' <summary>
    ''' Copies this entry into a new one of the operation given (0: none yet), in the same branch: the items
    ''' given (Nothing: all not deleted), each validated again, and with Copiar_Cli_For the supplier. With
    ''' Gravar the new entry is written.
    ''' </summary>
    Public Function Copia_Entrada(Ordem_Operacao As Integer, Itens As IEnumerable(Of Movimento_Item), Copiar_Cli_For As Boolean, Gravar As Boolean) As Retorno_Copia_Entrada
        Dim Retorno As New Retorno_Copia_Entrada
        If Not Linha_Nova Then
            Dim Ordem = Linha.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                If Not Contexto.Set(Of Movimento)().Any(Function(M) M.Ordem = Ordem) Then
                    Retorno.Falha = True
                    Return Retorno
                End If
            End Using
        End If
        Dim Copia As New Classe_Movimento_Entrada_Tela_Entrada
        Copia.Nova_Linha()
        Copia.Linha.Ordem_Filial = Linha.Ordem_Filial
        If Copiar_Cli_For AndAlso Linha.Ordem_Cli_For <> 0 Then Copia.Inicia_Cli_For(Linha.Ordem_Cli_For)
        If Ordem_Operacao <> 0 AndAlso Not Copia.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then Retorno.Falha = True
        Retorno.Lista_Itens_Nao_Adicionados = Copia.Importar_Itens(If(Itens, Controlador_Itens.Lista_Sem_Excluidos), Nothing)
        If Retorno.Lista_Itens_Nao_Adicionados.Count > 0 Then Retorno.Falha = True
        If Gravar Then Copia.Gravar_Linha()
        Retorno.Movimento = Copia
        Return Retorno
    End Function
#End Region

End Class
