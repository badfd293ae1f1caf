Imports System.Runtime.CompilerServices
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The filters of the operations search of one direction: the operation types listed (Tipos, the
''' codes of Operacoes.Tipo; none: every type), records per page and searching by the start of the
''' name. Gravar_Lista keeps them for the user; Limpa_Propriedades goes back to the defaults.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Operacoes
    Inherits Classe_Configuracoes_Filtros_Ativo_Inativo

    ''' <summary>The exit operation kind (Operacoes.Tipo) each kind box of the exit search stands for.</summary>
    Private Shared ReadOnly Tipos_Operacao_Saida As New Dictionary(Of String, Enumerador.Operacao_Saida) From {
        {"Tipo_Operacao_Venda", Enumerador.Operacao_Saida.Venda},
        {"Tipo_Operacao_Pre_Venda", Enumerador.Operacao_Saida.Pre_Venda},
        {"Tipo_Operacao_Consignacao", Enumerador.Operacao_Saida.Consignado},
        {"Tipo_Operacao_Venda_Produtos_Consignados", Enumerador.Operacao_Saida.Venda_Consignado},
        {"Tipo_Operacao_Devolucao_Consignacao", Enumerador.Operacao_Saida.Devolucao_Consignado},
        {"Tipo_Operacao_Transferencia", Enumerador.Operacao_Saida.Transferencia},
        {"Tipo_Operacao_Ajuste_Estoque", Enumerador.Operacao_Saida.SAIDA_AJUSTE_ESTOQUE},
        {"Tipo_Operacao_Orcamento_Venda", Enumerador.Operacao_Saida.Orçamento_Venda},
        {"Tipo_Operacao_DAV", Enumerador.Operacao_Saida.Dav},
        {"Tipo_Operacao_DAV_OS", Enumerador.Operacao_Saida.DAV_OS},
        {"Tipo_Operacao_Devolucao_Fornecedor", Enumerador.Operacao_Saida.Saida_DEVCMP},
        {"Tipo_Operacao_Devolucao", Enumerador.Operacao_Saida.Devolucao},
        {"Tipo_Reserva", Enumerador.Operacao_Saida.Reserva},
        {"Tipo_Venda_Futura", Enumerador.Operacao_Saida.Entrega_Futura},
        {"Tipo_Pedido_Venda", Enumerador.Operacao_Saida.Pedido_Venda}}

    ''' <summary>The entry operation kind (Operacoes.Tipo) each kind box of the entry search stands for.</summary>
    Private Shared ReadOnly Tipos_Operacao_Entrada As New Dictionary(Of String, Enumerador.Operacao_Entrada) From {
        {"Tipo_Operacao_Compra", Enumerador.Operacao_Entrada.Compra},
        {"Tipo_Operacao_Compra_Emprestados", Enumerador.Operacao_Entrada.Compra_Consignado},
        {"Tipo_Operacao_Pedido_Compra", Enumerador.Operacao_Entrada.Pedido_Compra},
        {"Tipo_Operacao_Emprestimo", Enumerador.Operacao_Entrada.Emprestimo},
        {"Tipo_Operacao_Devolucao", Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente},
        {"Tipo_Operacao_Devolucao_Consignacao", Enumerador.Operacao_Entrada.Devolucao_Consignacao},
        {"Tipo_Operacao_Inicializa_Estoque", Enumerador.Operacao_Entrada.Inicial},
        {"Tipo_Operacao_Contagem_Estoque", Enumerador.Operacao_Entrada.Inventario}}

    Private ReadOnly _Operacao As Enumerador.Tipos_Operacao

    Public Sub New(Operacao As Enumerador.Tipos_Operacao)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem,
                   If(Operacao = Enumerador.Tipos_Operacao.Entrada, "Busca_Operacoes_Entrada", "Busca_Operacoes_Saida"), "", True)
        _Operacao = Operacao
    End Sub

    ''' <summary>The code (Operacoes.Tipo) of the kind box Nome in the filter's direction (Nothing: no kind of that direction).</summary>
    Private Function Codigo_Tipo(Nome As String) As String
        If _Operacao = Enumerador.Tipos_Operacao.Entrada Then
            If Tipos_Operacao_Entrada.ContainsKey(Nome) Then Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Operacao_Entrada(Nome)))
        ElseIf Tipos_Operacao_Saida.ContainsKey(Nome) Then
            Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Operacao_Saida(Nome)))
        End If
        Return Nothing
    End Function

    ''' <summary>Whether Tipos holds the kind of the calling box property.</summary>
    Private Function Ler_Tipo(<CallerMemberName> Optional Nome As String = Nothing) As Boolean
        Dim Codigo = Codigo_Tipo(Nome)
        Return Codigo IsNot Nothing AndAlso Tipos_Selecionados().Contains(Codigo)
    End Function

    ''' <summary>Adds the kind of the calling box property to Tipos (Valor) or takes it out.</summary>
    Private Sub Gravar_Tipo(Valor As Boolean, <CallerMemberName> Optional Nome As String = Nothing)
        Dim Codigo = Codigo_Tipo(Nome)
        If Codigo Is Nothing Then Exit Sub
        Dim Lista_Tipos = Tipos_Selecionados()
        Lista_Tipos.Remove(Codigo)
        If Valor Then Lista_Tipos.Add(Codigo)
        Tipos = String.Join(",", Lista_Tipos)
        Envia_Propriedade_Alterada(Nome)
    End Sub

    ''' <summary>The operation types listed, comma separated ("": every type).</summary>
    Public Property Tipos As String
        Get
            Return Valor_Campo_Tipado("Tipos", "")
        End Get
        Set(value As String)
            Valor_Campo("Tipos") = value
        End Set
    End Property

    ''' <summary>The codes of Tipos, one by one.</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Return If(Tipos, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(T) T.Trim()).Where(Function(T) T <> "").ToList()
    End Function

    ''' <summary>Every type of operation, whatever Tipos holds.</summary>
    Public Property Tipo_Todas As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Todas", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Todas") = value
        End Set
    End Property

    Public Property Tipo_Operacao_Venda As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Pre_Venda As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Consignacao As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Venda_Produtos_Consignados As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Devolucao_Consignacao As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Transferencia As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Ajuste_Estoque As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Orcamento_Venda As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_DAV As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_DAV_OS As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Devolucao_Fornecedor As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Devolucao As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Reserva As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Venda_Futura As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Pedido_Venda As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Compra As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Compra_Emprestados As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Pedido_Compra As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Emprestimo As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Inicializa_Estoque As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Contagem_Estoque As Boolean
        Get
            Return Ler_Tipo()
        End Get
        Set(value As Boolean)
            Gravar_Tipo(value)
        End Set
    End Property

    ''' <summary>Back to the default filters: every type, the screen's page size.</summary>
    Public Sub Limpa_Propriedades()
        Tipos = ""
        For Each Tipo In Tipos_Operacao_Saida.Keys.Union(Tipos_Operacao_Entrada.Keys)
            Envia_Propriedade_Alterada(Tipo)
        Next
        Tipo_Todas = True
        Ativo = True
        Inativo = False
        Todos_Ativo_Inativo = False
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
    End Sub

    ''' <summary>The operations of Consulta that hold Texto (name or code), active or inactive as chosen, of the types chosen.</summary>
    Public Function Filtrar(Consulta As IQueryable(Of Operacoes), Texto As String) As IQueryable(Of Operacoes)
        If Filtra_Ativo_Inativo Then
            Dim Inativas = Inativo
            Consulta = Consulta.Where(Function(O) O.Inativo = Inativas)
        End If
        Dim Tipos = If(Tipo_Todas, New List(Of String), Tipos_Selecionados())
        If Tipos.Count > 0 Then Consulta = Consulta.Where(Function(O) Tipos.Contains(O.Tipo))
        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Buscar_Apenas_Pelo_Inicio Then
                Consulta = Consulta.Where(Function(O) O.Nome.StartsWith(Texto) OrElse O.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(O) O.Nome.Contains(Texto) OrElse O.Codigo = Texto)
            End If
        End If
        Return Consulta
    End Function

End Class
