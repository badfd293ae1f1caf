Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Follow-up of the sales: per product, what was sold in a period in the branch (required), to the customer and by
''' the seller chosen (Corporate edition), of the manufacturer, class, subclass, group, family and searches chosen
''' (all when none; services only when Mostrar_Servicos), against what the same quantity is worth by a reference: the
''' price table chosen (Usar_Tabela) or, in the Corporate edition, the product's cost price or average cost in the
''' branch (no table keeps the cost an item had when it was sold, so the current one is used). Pesquisar_Acompanhamento
''' reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Acompanhamento_Venda_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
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

    ''' <summary>Services are listed too.</summary>
    Public Property Mostrar_Servicos As Boolean

    ''' <summary>The price tables, one of which may be the reference.</summary>
    Public ReadOnly Property Controlador_Tabelas As New List(Of Tabelas_Preco)
    Public Property Ordem_Tabela As Integer
    Public Property Usar_Tabela As Boolean = True
    Public Property Usar_Custo As Boolean
    Public Property Usar_Custo_Medio As Boolean

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Acompanhamento_Venda)

    Public Sub New()
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Controlador_Tabelas.AddRange(Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList())
            End Using
        Catch ex As Exception
            ' Without a database (the designer) no table is offered.
        End Try
        Ordem_Tabela = Controlador_Tabelas.Select(Function(T) T.Ordem).FirstOrDefault()
    End Sub

    ''' <summary>A product's line: sold against the reference, the difference and its share of the reference.</summary>
    Public Shared Function Nova_Linha(Produto As String, Quantidade As Decimal, Valor_Vendido As Decimal, Valor_Referencia As Decimal) As Linha_Acompanhamento_Venda
        Return New Linha_Acompanhamento_Venda With {
            .Produto = Produto, .Quantidade = Quantidade, .Valor_Vendido = Valor_Vendido, .Valor_Referencia = Valor_Referencia,
            .Diferenca = Valor_Vendido - Valor_Referencia,
            .Percentual = If(Valor_Referencia = 0, 0, Math.Round((Valor_Vendido - Valor_Referencia) * 100 / Valor_Referencia, 2))}
    End Function

    Private Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Chave_Filtro(Detalhe_Cliente) <> 0 Then Throw New Campo_Corporate("Cliente", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Chave_Filtro(Detalhe_Vendedor1) <> 0 Then Throw New Campo_Corporate("Vendedor", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Not Usar_Tabela AndAlso Usar_Custo Then Throw New Campo_Corporate("Custo no Momento da Venda", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Not Usar_Tabela AndAlso Usar_Custo_Medio Then Throw New Campo_Corporate("Custo Medio no Momento da Venda", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
        If (Usar_Tabela OrElse Not (Usar_Custo OrElse Usar_Custo_Medio)) AndAlso Ordem_Tabela = 0 Then
            Throw New Campo_Obrigatorio_Branco("Tabela", "Escolha a tabela de preços.")
        End If
    End Sub

    ''' <summary>Reads and sums per product the items sold of the filters (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Acompanhamento()
        Validar()
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Vendedor = Chave_Filtro(Detalhe_Vendedor1)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse)
        Dim Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Com_Servicos = Mostrar_Servicos, Tabela = Ordem_Tabela
        Dim Pela_Tabela = Usar_Tabela OrElse Not (Usar_Custo OrElse Usar_Custo_Medio), Pelo_Medio = Usar_Custo_Medio
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Filial)
                Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(T) T.Ordem_Tabela_Preco = Tabela)
                Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                             Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                   M.Ordem_Filial = Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                   (Com_Servicos OrElse P.Tipo <> Servico) AndAlso
                                   (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso
                                   (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso
                                   (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso
                                   (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                   (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                             Select Produto = P.Ordem, P.Codigo, P.Nome, I.Quantidade, I.Preco_Total_Com_Desconto,
                                    Preco_Tabela = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault(),
                                    Custo = Custos.Where(Function(F) F.Ordem_Prod_Serv = P.Ordem).Select(Function(F) CType(F.Preco_Custo, Decimal?)).FirstOrDefault(),
                                    Custo_Medio = Custos.Where(Function(F) F.Ordem_Prod_Serv = P.Ordem).Select(Function(F) CType(F.Preco_Custo_Medio, Decimal?)).FirstOrDefault()).ToList()
                Lista = (From I In Itens
                         Group I By I.Produto Into Do_Produto = Group
                         Let Referencia = Do_Produto.Sum(Function(X) X.Quantidade * If(If(Pela_Tabela, X.Preco_Tabela, If(Pelo_Medio, X.Custo_Medio, X.Custo)), 0D))
                         Select Nova_Linha(Do_Produto.First().Codigo & " - " & Do_Produto.First().Nome, Do_Produto.Sum(Function(X) X.Quantidade),
                                           Do_Produto.Sum(Function(X) X.Preco_Total_Com_Desconto), Math.Round(Referencia, 2))).
                        OrderBy(Function(L) L.Produto).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro))
    End Sub

    ''' <summary>Prints the products read with what was sold, the reference value, the difference and its share, and the totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Acompanhamento de Vendas")
        Dim Referencia = If(Usar_Tabela OrElse Not (Usar_Custo OrElse Usar_Custo_Medio),
                            "Tabela " & Controlador_Tabelas.Where(Function(T) T.Ordem = Ordem_Tabela).Select(Function(T) T.Nome).FirstOrDefault(),
                            If(Usar_Custo_Medio, "Custo médio atual", "Preço de custo atual"))
        Layout.Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor_Vendido", "Vendido", "N2", True).
            Coluna("Valor_Referencia", "Referência", "N2", True).Coluna("Diferenca", "Diferença", "N2", True).Coluna("Percentual", "%", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Referência") With {.Text = Referencia})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor1.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
