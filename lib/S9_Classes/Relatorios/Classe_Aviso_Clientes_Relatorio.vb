Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Notice to the customers: the customer orders (Encomendas) still pending and not yet notified of the branch chosen
''' (required) and of the supplier chosen (all when none), under each customer, with the product's price in the table
''' chosen when Imprimir_Preco (the table is then required), in the order chosen (customer, product or date).
''' Pesquisar_Aviso reads and prints them; with Atualizar_Itens the orders printed are recorded as notified today, in
''' the way of notice chosen (Modo_Aviso). Pesquisa_Concluida follows the print.
''' </summary>
Public Class Classe_Aviso_Clientes_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The ways a customer is notified, as the customer orders record them.</summary>
    Public ReadOnly Property TD_Tipo_Aviso As New List(Of String) From {"Telefone", "E-mail", "SMS", "Pessoalmente"}

    Private _Modo_Aviso As String = "Telefone"
    ''' <summary>The way the customers printed are notified (recorded with Atualizar_Itens).</summary>
    Public Property Modo_Aviso As String
        Get
            Return _Modo_Aviso
        End Get
        Set(value As String)
            SetProperty(_Modo_Aviso, value)
        End Set
    End Property

    Private _Atualizar_Itens As Boolean
    ''' <summary>The orders printed are recorded as notified.</summary>
    Public Property Atualizar_Itens As Boolean
        Get
            Return _Atualizar_Itens
        End Get
        Set(value As Boolean)
            SetProperty(_Atualizar_Itens, value)
        End Set
    End Property

    Private _Imprimir_Preco As Boolean = True
    ''' <summary>The price of each product in the table chosen is printed.</summary>
    Public Property Imprimir_Preco As Boolean
        Get
            Return _Imprimir_Preco
        End Get
        Set(value As Boolean)
            SetProperty(_Imprimir_Preco, value)
        End Set
    End Property

    Private _Tabelas As List(Of Tabelas_Preco)
    Private ReadOnly Property Tabelas As List(Of Tabelas_Preco)
        Get
            If _Tabelas Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Tabelas = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Tabelas
        End Get
    End Property

    ''' <summary>The names of the price tables (read on first use).</summary>
    Public ReadOnly Property TD_Tabela As List(Of String)
        Get
            Return Tabelas.Select(Function(T) T.Nome).ToList()
        End Get
    End Property

    Private _Tabela As String
    ''' <summary>The name of the price table whose prices are printed.</summary>
    Public Property Tabela As String
        Get
            Return _Tabela
        End Get
        Set(value As String)
            SetProperty(_Tabela, value)
        End Set
    End Property

    ''' <summary>The orders of the report.</summary>
    Public ReadOnly Property TD_Ordem As New List(Of String) From {"Cliente", "Produto", "Data"}

    Private _Ordem As String = "Cliente"
    Public Property Ordem As String
        Get
            Return _Ordem
        End Get
        Set(value As String)
            SetProperty(_Ordem, value)
        End Set
    End Property

    ''' <summary>The orders read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Aviso_Cliente)


    ''' <summary>The branch is required, and the price table when prices are printed.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Imprimir_Preco AndAlso Ordem_Tabela() = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela", "O campo 'Tabela' deve ser preenchido.")
    End Sub

    Private Function Ordem_Tabela() As Integer
        Dim Nome = Tabela
        If String.IsNullOrEmpty(Nome) Then Return 0
        Return Tabelas.Where(Function(T) T.Nome = Nome).Select(Function(T) T.Ordem).FirstOrDefault()
    End Function

    ''' <summary>The lines in the order chosen: by customer (then date), product (then customer) or date (then sequence).</summary>
    Public Shared Function Ordenar(Linhas As IEnumerable(Of Linha_Aviso_Cliente), Ordem As String) As List(Of Linha_Aviso_Cliente)
        Select Case Ordem
            Case "Produto" : Return Linhas.OrderBy(Function(L) L.Produto).ThenBy(Function(L) L.Cliente).ToList()
            Case "Data" : Return Linhas.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
            Case Else : Return Linhas.OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
        End Select
    End Function

    ''' <summary>
    ''' Validates the filters, reads the pending orders not yet notified (Lista) and prints them; with Atualizar_Itens
    ''' they are then recorded as notified. Pesquisa_Concluida follows.
    ''' </summary>
    Public Sub Pesquisar_Aviso()
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Tabela_Preco = If(Imprimir_Preco, Ordem_Tabela(), 0)
        Dim Pendente = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
        Dim Ordens As List(Of Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(T) T.Ordem_Tabela_Preco = Tabela_Preco)
            Dim Lidas = (From E In Contexto.Set(Of Encomendas)().AsNoTracking()
                         Join C In Contexto.Set(Of Cli_For)() On E.Ordem_Cli_For Equals C.Ordem
                         Join P In Contexto.Set(Of Prod_Serv)() On E.Ordem_Prod_Serv Equals P.Ordem
                         Where E.Situacao = Pendente AndAlso Not E.Cliente_Avisado AndAlso E.Ordem_Filial = Filial AndAlso
                               (Fornecedor = 0 OrElse E.Ordem_Fornecedor = Fornecedor)
                         Select E.Ordem, E.Data, E.Sequencia, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, C.Cidade, P.Codigo, P.Nome, E.Quantidade, E.Quantidade_Disponivel,
                                Preco = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault()).ToList()
            Ordens = Lidas.Select(Function(E) E.Ordem).ToList()
            Lista = Ordenar(Lidas.Select(Function(E) New Linha_Aviso_Cliente With {
                                             .Cliente = E.Codigo_Cliente & " - " & E.Nome_Cliente, .Cidade = E.Cidade, .Data = E.Data, .Sequencia = E.Sequencia,
                                             .Produto = E.Codigo & " - " & E.Nome, .Quantidade = E.Quantidade, .Quantidade_Disponivel = E.Quantidade_Disponivel,
                                             .Preco = If(E.Preco, 0D), .Total = E.Quantidade * If(E.Preco, 0D)}), Ordem)
        End Using
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista))
        Abrir_Relatorio()
        If Atualizar_Itens AndAlso Ordens.Count > 0 Then Marcar_Avisados(Ordens)
    End Sub

    ''' <summary>Records the orders given as notified today, in the way of notice chosen.</summary>
    Private Sub Marcar_Avisados(Ordens As List(Of Integer))
        Dim Modo = Modo_Aviso
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each E In Contexto.Set(Of Encomendas)().Where(Function(X) Ordens.Contains(X.Ordem)).ToList()
                E.Cliente_Avisado = True
                E.Data_Aviso = Date.Today
                E.Tipo_Aviso = Modo
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Prints the orders read under each customer; the prices and totals only when Imprimir_Preco.</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Aviso aos Clientes") With {.Campo_Grupo = If(Ordem = "Produto", "Produto", "Cliente"),
                                                                       .Titulo_Grupo = If(Ordem = "Produto", "Produto: ", "Cliente: ")}
        If Ordem = "Produto" Then Modelo.Coluna("Cliente", "Cliente").Coluna("Cidade", "Cidade") Else Modelo.Coluna("Produto", "Produto")
        Modelo.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Encomenda").Coluna("Quantidade", "Quantidade", "N3").Coluna("Quantidade_Disponivel", "Disponível", "N3")
        If Imprimir_Preco Then Modelo.Coluna("Preco", "Preço", "N2").Coluna("Total", "Total", "N2", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        If Imprimir_Preco Then Modelo.Filtro("Tabela", Tabela)
        Modelo.Filtro("Aviso", Modo_Aviso)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
