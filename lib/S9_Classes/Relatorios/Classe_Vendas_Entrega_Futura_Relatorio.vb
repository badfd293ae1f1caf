Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the future-delivery sales (exits of an operation of the kind Entrega_Futura, not cancelled) of a period, of the branch, customer,
''' product, kind of product, class, subclass, group, family and searches chosen (all when none): each item with what
''' was sold, what was delivered (its stock effected) and what is still to deliver, in quantity and value (the item's
''' total in the proportion of the quantity not yet delivered). Tipo: item by item (Analitico) or per product
''' (Sintetico). Pesquisar_Vendas_Futuras reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Vendas_Entrega_Futura_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Tipos
        Analitico
        Sintetico
    End Enum

    Public Enum Ordens
        Data
        Cliente
        Produto
    End Enum

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tipos As Tipos() = {Tipos.Analitico, Tipos.Sintetico}
    Public Property Tipo As Tipos = Tipos.Analitico

    ''' <summary>The kinds of product offered, by the code products keep in Prod_Serv.Tipo ("": all of them).</summary>
    Public ReadOnly Property Lista_Tipos_Produto As New Dictionary(Of String, String) From {
        {"", "Todos"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade)), "Grade"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)), "Lote"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)), "Série"},
        {CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao)), "Edição"}}
    Public Property Tipo_Produto As String = ""

    Public ReadOnly Property Lista_Ordens As Ordens() = {Ordens.Data, Ordens.Cliente, Ordens.Produto}
    Public Property Ordem As Ordens = Ordens.Data

    ''' <summary>The items read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Venda_Entrega_Futura)

    ''' <summary>An item sold with what was delivered of it (Quantidade_Entregue, never above what was sold).</summary>
    Public Shared Function Nova_Linha(Data As Date?, Sequencia As Integer, Cliente As String, Produto As String,
                                      Quantidade As Decimal, Quantidade_Entregue As Decimal, Valor_Total As Decimal) As Linha_Venda_Entrega_Futura
        Dim Entregue = Math.Min(Math.Max(0D, Quantidade_Entregue), Quantidade)
        Dim Pendente = Math.Max(0D, Quantidade - Entregue)
        Return New Linha_Venda_Entrega_Futura With {
            .Data = Data, .Sequencia = Sequencia, .Cliente = Cliente, .Produto = Produto,
            .Quantidade = Quantidade, .Quantidade_Entregue = Entregue, .Quantidade_Pendente = Pendente, .Valor_Total = Valor_Total,
            .Valor_Pendente = If(Quantidade = 0, 0D, Math.Round(Valor_Total * Pendente / Quantidade, 2))}
    End Function

    ''' <summary>The items of each product summed in one line (Sintetico), in product order.</summary>
    Public Shared Function Por_Produto(Linhas As IEnumerable(Of Linha_Venda_Entrega_Futura)) As List(Of Linha_Venda_Entrega_Futura)
        Return (From L In Linhas
                Group L By L.Produto Into Do_Produto = Group
                Order By Produto
                Select New Linha_Venda_Entrega_Futura With {
                    .Produto = Produto, .Quantidade = Do_Produto.Sum(Function(X) X.Quantidade),
                    .Quantidade_Entregue = Do_Produto.Sum(Function(X) X.Quantidade_Entregue),
                    .Quantidade_Pendente = Do_Produto.Sum(Function(X) X.Quantidade_Pendente),
                    .Valor_Total = Do_Produto.Sum(Function(X) X.Valor_Total), .Valor_Pendente = Do_Produto.Sum(Function(X) X.Valor_Pendente)}).ToList()
    End Function

    ''' <summary>Reads the items of the future-delivery sales of the filters (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Vendas_Futuras()
        Validar_Periodo()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Tipo_VEF = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Entrega_Futura))
        Dim Cancelado = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Cancelado))
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Tipo_Codigo = If(Tipo_Produto, "")
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Itens = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                             Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                             Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                             Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Clientes = Group
                             From C In Clientes.DefaultIfEmpty()
                             Where M.Entrada_Saida = Saida AndAlso O.Tipo = Tipo_VEF AndAlso Not M.Apagado AndAlso
                                   (M.Situacao_VEF Is Nothing OrElse M.Situacao_VEF <> Cancelado) AndAlso Not I.Linha_Excluida AndAlso
                                   M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                                   (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso (Produto = 0 OrElse P.Ordem = Produto) AndAlso
                                   (Tipo_Codigo = "" OrElse P.Tipo = Tipo_Codigo) AndAlso
                                   (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                   (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                   (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                             Select M.Data, M.Sequencia, I.Numero_Linha, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, I.Codigo, I.Nome,
                                    I.Nome_Cor, I.Nome_Tamanho, I.Nome_Edicao, I.Quantidade, I.Estoque_Efetivado, I.Preco_Total_Com_Desconto).ToList()
                Lista = Itens.Select(Function(I) Nova_Linha(I.Data, I.Sequencia,
                                                            If(I.Codigo_Cliente Is Nothing, "", I.Codigo_Cliente & " - " & I.Nome_Cliente),
                                                            I.Codigo & " - " & I.Nome & String.Concat({I.Nome_Cor, I.Nome_Tamanho, I.Nome_Edicao}.Where(Function(N) Not String.IsNullOrEmpty(N)).Select(Function(N) " " & N)),
                                                            I.Quantidade, I.Estoque_Efetivado, I.Preco_Total_Com_Desconto)).ToList()
            End Using
            Select Case Ordem
                Case Ordens.Cliente : Lista = Lista.OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
                Case Ordens.Produto : Lista = Lista.OrderBy(Function(L) L.Produto).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
                Case Else : Lista = Lista.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
            End Select
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro))
    End Sub

    ''' <summary>Prints the items read, one by one or per product, with the totals of what was sold and what is still to deliver.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Vendas para Entrega Futura" & If(Tipo = Tipos.Sintetico, " por Produto", ""))
        If Tipo = Tipos.Analitico Then
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Venda").Coluna("Cliente", "Cliente")
        End If
        Layout.Coluna("Produto", "Produto").Coluna("Quantidade", "Vendida", "N3", True).Coluna("Quantidade_Entregue", "Entregue", "N3", True).
            Coluna("Quantidade_Pendente", "A Entregar", "N3", True).Coluna("Valor_Total", "Total", "N2", True).Coluna("Valor_Pendente", "Valor a Entregar", "N2", True)
        If Tipo = Tipos.Analitico Then Layout.Paisagem = True
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        If Not String.IsNullOrEmpty(Tipo_Produto) AndAlso Lista_Tipos_Produto.ContainsKey(Tipo_Produto) Then Layout.Filtro("Tipo de Produto", Lista_Tipos_Produto(Tipo_Produto))
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Tipo = Tipos.Sintetico, Por_Produto(Lista), Lista), Layout)
    End Sub

End Class
