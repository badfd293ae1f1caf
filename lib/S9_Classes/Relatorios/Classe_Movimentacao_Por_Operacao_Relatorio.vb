Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the products moved by operation: the items (not deleted) of the movements not deleted of the branch chosen
''' (required) between the two dates, of the product, customer, customer class and product classification chosen (all
''' when none), whose operation is of the kinds ticked (Operacoes.Tipo, read through the movement's search row; every
''' kind when none is ticked; Outros: the kinds no box stands for), the exits for the Saida boxes and the entries for the
''' Entrada ones, as the products without movement report maps its boxes. Analitico lists each item under its operation;
''' Sintetico gives one line per product of each operation with the quantity and value. Pesquisar_Vendas reads them and
''' raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Movimentacao_Por_Operacao_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The items read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Movimentacao_Por_Operacao)

#Region "Operações"

    Private ReadOnly _Operacoes As New HashSet(Of String)

    Private Function Marcada(<Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing) As Boolean
        Return _Operacoes.Contains(Nome)
    End Function

    Private Sub Marcar(Valor As Boolean, <Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing)
        If Valor = _Operacoes.Contains(Nome) Then Return
        If Valor Then _Operacoes.Add(Nome) Else _Operacoes.Remove(Nome)
        Envia_Propriedade_Alterada(Nome)
    End Sub

    ''' <summary>
    ''' The kinds of operation of the boxes ticked of one direction (Saida or Entrada), each box standing for the kinds its
    ''' namesake of the products without movement report stands for; Outros: whether that box is ticked.
    ''' </summary>
    Private Function Tipos_Marcados(Direcao As String, ByRef Outros As Boolean) As List(Of String)
        Outros = _Operacoes.Contains("Tipo_Operacao_" & Direcao & "_Outros")
        Return _Operacoes.Where(Function(N) N.StartsWith("Tipo_Operacao_" & Direcao & "_")).
                          Select(Function(N) "Operacoes_" & N.Substring("Tipo_Operacao_".Length)).
                          Where(Function(N) Classe_Produtos_Sem_Movimentacao_Relatorio.Tipos_Operacoes.ContainsKey(N)).
                          SelectMany(Function(N) Classe_Produtos_Sem_Movimentacao_Relatorio.Tipos_Operacoes(N)).ToList()
    End Function

    Public Property Tipo_Operacao_Saida_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Pre_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Consignacao As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Venda_De_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Devolucao_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Transferencia As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Ajustes_Estoque As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Gratis As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Orcamento_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_DAV As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_DAV_OS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Devolucao_Fornecedor As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Reserva_Mercadorias As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Entrega_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Pedido_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Saida_Outros As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Compra As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Compra_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Recebimento_Consignacao As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Devolucao_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Transferencia As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Ajuste_Estoque As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Pedido_Compra As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Gratis As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Devolucao_Cliente As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Outros As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Cancelamento_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrada_Cancelamento_Entrega_Realizada_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The items whose operation is of the kinds ticked: the exits of the Saida boxes, the entries of the Entrada ones, with
    ''' Outros the kinds of that direction no box stands for; all when no box is ticked.
    ''' </summary>
    Public Function Escolher(Linhas As IEnumerable(Of Linha_Movimentacao_Por_Operacao)) As List(Of Linha_Movimentacao_Por_Operacao)
        Dim Outros_Saida, Outros_Entrada As Boolean
        Dim Saidas = Tipos_Marcados("Saida", Outros_Saida), Entradas = Tipos_Marcados("Entrada", Outros_Entrada)
        If _Operacoes.Count = 0 Then Return Linhas.ToList()
        Dim Listados_Saida = Classe_Produtos_Sem_Movimentacao_Relatorio.Tipos_Listados("Saida")
        Dim Listados_Entrada = Classe_Produtos_Sem_Movimentacao_Relatorio.Tipos_Listados("Entrada")
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Return Linhas.Where(Function(L) (L.Tipo_Operacao = Saida AndAlso (Saidas.Contains(L.Tipo) OrElse (Outros_Saida AndAlso Not Listados_Saida.Contains(L.Tipo)))) OrElse
                                        (L.Tipo_Operacao = Entrada AndAlso (Entradas.Contains(L.Tipo) OrElse (Outros_Entrada AndAlso Not Listados_Entrada.Contains(L.Tipo))))).ToList()
    End Function

    ''' <summary>The lines printed: the items by operation and date (Analitico) or one line per product of each operation adding them up (Sintetico).</summary>
    Public Function Montar_Linhas() As List(Of Linha_Movimentacao_Por_Operacao)
        If Tipo_Relatorio <> Tipo_Relatorios_Contas.Sintetico Then
            Return Lista.OrderBy(Function(L) L.Operacao).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
        End If
        Return (From L In Lista Group L By L.Operacao, L.Codigo, L.Produto Into Grupo = Group
                Order By Operacao, Produto
                Select New Linha_Movimentacao_Por_Operacao With {.Operacao = Operacao, .Codigo = Codigo, .Produto = Produto,
                                                                 .Quantidade = Grupo.Sum(Function(X) X.Quantidade), .Valor = Grupo.Sum(Function(X) X.Valor)}).ToList()
    End Function

    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Obrigatorio_Branco("Filial", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>Checks the branch and the period and reads the items (Lista) away from the screen's thread; Pesquisa_Concluida follows.</summary>
    Public Function Pesquisar_Vendas() As Task
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Produto = Chave_Filtro(Detalhe_Prod_Serv), Cliente = Chave_Filtro(Detalhe_Cliente)
        Dim Classe_Cliente = Chave_Filtro(Detalhe_Classe_Cliente), Fabricante = Chave_Filtro(Detalhe_Fabricante)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familia)
        Dim P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Return Task.Run(
            Sub()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                 Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                 Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                                 Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                 Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals P.Ordem
                                 Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                                 From C In Pessoas.DefaultIfEmpty()
                                 Where Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                                       M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Produto = 0 OrElse P.Ordem = Produto) AndAlso
                                       (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso (Classe_Cliente = 0 OrElse (C IsNot Nothing AndAlso C.Ordem_Classe = Classe_Cliente)) AndAlso
                                       (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso
                                       (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso
                                       (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                       (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                                 Select New Linha_Movimentacao_Por_Operacao With {.Operacao = O.Nome, .Tipo = O.Tipo, .Tipo_Operacao = M.Entrada_Saida, .Data = M.Data,
                                                                                  .Sequencia = M.Sequencia, .Cli_For = If(C Is Nothing, "", C.Nome), .Codigo = P.Codigo,
                                                                                  .Produto = P.Nome, .Quantidade = I.Quantidade, .Valor = I.Preco_Total_Com_Desconto}).ToList()
                    Lista = Escolher(Itens)
                End Using
                RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Nothing))
            End Sub)
    End Function

    ''' <summary>Prints the lines of Montar_Linhas under each operation.</summary>
    Public Sub Abrir_Relatorios()
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Modelo As New Modelo_Relatorio("Movimentação por Operação" & If(Sintetico, " (Sintético)", "")) With {.Campo_Grupo = "Operacao", .Titulo_Grupo = "Operação: "}
        If Not Sintetico Then Modelo.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Sequência").Coluna("Cli_For", "Cliente/Fornecedor")
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor", "Valor", "N2", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Período", Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy"))
        Modelo.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Modelo.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Modelo.Filtro("Classe de Cliente", Detalhe_Classe_Cliente.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Montar_Linhas(), Modelo)
    End Sub

End Class
