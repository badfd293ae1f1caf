Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Statement of results of a branch from the month of DataI to the month of DataF: the revenue of
''' the sales, less the cost of the goods sold (the product's cost, its average cost, or its price
''' in a price table, Tipo_Tabela), the card fees (Taxa_Cartoes) and the expenses paid, by account
''' of the chart of accounts, giving the result. Bloco "Mensal" sets one statement per month,
''' "Período" one for the whole period. Average cost, free products and card fees are Corporate options.
''' </summary>
Public Class Classe_Demonstrativo_Resultado_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Bloco_Periodo As String = "Período"
    Public Const Bloco_Mensal As String = "Mensal"

    Private _DataI As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _DataF As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _Bloco As String = Bloco_Periodo
    Private _Tipo_Tabela As Boolean
    Private _Tabela As Tabelas_Preco
    Private _Custo_Produto_Vendido As Boolean = True
    Private _Custo_Medio_Produto_Vendido As Boolean
    Private _Produto_Gratis As Boolean
    Private _Taxa_Cartoes As Boolean

    Public Event Terminou_Pesquisas()

    ''' <summary>The statement starts on the current branch.</summary>
    Public Sub New()
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial IsNot Nothing Then Detalhe_Filial.Valor_Chave = Filial.Codigo
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Lista_Ordens As String() = {Bloco_Periodo, Bloco_Mensal}
    ''' <summary>The price tables the cost may be taken from (Adiciona_Tabelas).</summary>
    Public ReadOnly Property Tabelas As New ObjectModel.ObservableCollection(Of Tabelas_Preco)

    Public Property DataI As Date?
        Get
            Return _DataI
        End Get
        Set(value As Date?)
            SetProperty(_DataI, value)
        End Set
    End Property

    Public Property DataF As Date?
        Get
            Return _DataF
        End Get
        Set(value As Date?)
            SetProperty(_DataF, value)
        End Set
    End Property

    Public Property Bloco As String
        Get
            Return _Bloco
        End Get
        Set(value As String)
            SetProperty(_Bloco, value)
        End Set
    End Property

    ''' <summary>The cost of the goods sold is their price in Tabela.</summary>
    Public Property Tipo_Tabela As Boolean
        Get
            Return _Tipo_Tabela
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Tabela, value)
        End Set
    End Property

    Public Property Tabela As Tabelas_Preco
        Get
            Return _Tabela
        End Get
        Set(value As Tabelas_Preco)
            SetProperty(_Tabela, value)
        End Set
    End Property

    ''' <summary>The cost of the goods sold is their cost price in the branch.</summary>
    Public Property Custo_Produto_Vendido As Boolean
        Get
            Return _Custo_Produto_Vendido
        End Get
        Set(value As Boolean)
            SetProperty(_Custo_Produto_Vendido, value)
        End Set
    End Property

    ''' <summary>The cost of the goods sold is their average cost in the branch.</summary>
    Public Property Custo_Medio_Produto_Vendido As Boolean
        Get
            Return _Custo_Medio_Produto_Vendido
        End Get
        Set(value As Boolean)
            SetProperty(_Custo_Medio_Produto_Vendido, value)
        End Set
    End Property

    ''' <summary>Items given away (sold at no price) count their cost too.</summary>
    Public Property Produto_Gratis As Boolean
        Get
            Return _Produto_Gratis
        End Get
        Set(value As Boolean)
            SetProperty(_Produto_Gratis, value)
        End Set
    End Property

    ''' <summary>The fees of the card receivables of the period are taken off.</summary>
    Public Property Taxa_Cartoes As Boolean
        Get
            Return _Taxa_Cartoes
        End Get
        Set(value As Boolean)
            SetProperty(_Taxa_Cartoes, value)
        End Set
    End Property

    ''' <summary>The lines of the last search.</summary>
    Public Property Linhas As New List(Of Linha_Demonstrativo_Resultado)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Lists the price tables.</summary>
    Public Sub Adiciona_Tabelas()
        Tabelas.Clear()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Tabela_Preco In Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                Tabelas.Add(Tabela_Preco)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Branch, months and (costing by table) the table required, the final month not before the
    ''' first; the Corporate options refused (Campo_Corporate) unless the licence grants the edition.
    ''' </summary>
    Public Overridable Sub Validar()
        If Ordem(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not DataI.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not DataF.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Primeiro_Dia(DataF.Value) < Primeiro_Dia(DataI.Value) Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
        If Tipo_Tabela AndAlso Tabela Is Nothing Then Throw New Campo_Obrigatorio_Branco("Tabela", "Escolha a tabela de preços do custo.")
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim Mensagem = Ambiente.Sistema.Mensagem_Padrao_Para_Corporate
            If Custo_Medio_Produto_Vendido AndAlso Not Tipo_Tabela Then Throw New Campo_Corporate("Custo Medio Venda", Mensagem)
            If Produto_Gratis Then Throw New Campo_Corporate("Produto Gratis", Mensagem)
            If Taxa_Cartoes Then Throw New Campo_Corporate("Taxa Administracao", Mensagem)
        End If
    End Sub

    Private Shared Function Primeiro_Dia(Data As Date) As Date
        Return New Date(Data.Year, Data.Month, 1)
    End Function

    ''' <summary>
    ''' The statement of one period: the revenue, the cost of the goods sold, the card fees and the
    ''' expenses (by account, largest first), and the result; each with its share of the revenue.
    ''' </summary>
    Public Shared Function Montar_Linhas(Periodo As String, Receita As Decimal, Custo As Decimal, Taxas As Decimal,
                                         Despesas As IEnumerable(Of KeyValuePair(Of String, Decimal))) As List(Of Linha_Demonstrativo_Resultado)
        Dim Linhas As New List(Of Linha_Demonstrativo_Resultado)
        Dim Adicionar = Sub(Grupo As String, Descricao As String, Valor As Decimal)
                            Linhas.Add(New Linha_Demonstrativo_Resultado With {.Periodo = Periodo, .Grupo = Grupo, .Descricao = Descricao, .Valor = Valor,
                                                                               .Percentual = If(Receita = 0, 0, Math.Round(Valor * 100 / Receita, 2))})
                        End Sub
        Adicionar("Receitas", "Receita das vendas", Receita)
        Adicionar("Custos", "Custo das mercadorias vendidas", -Custo)
        If Taxas <> 0 Then Adicionar("Custos", "Taxas de cartões", -Taxas)
        Adicionar("Resultado", "Lucro bruto", Receita - Custo - Taxas)
        For Each Despesa In Despesas.OrderByDescending(Function(D) D.Value)
            Adicionar("Despesas", Despesa.Key, -Despesa.Value)
        Next
        Adicionar("Resultado", "Resultado do período", Receita - Custo - Taxas - Despesas.Sum(Function(D) D.Value))
        Return Linhas
    End Function

    ''' <summary>The statement of the months from Inicio up to (not including) Fim, read from the database.</summary>
    Protected Function Resultado_Periodo(Contexto As S9DbContext, Periodo As String, Inicio As Date, Fim As Date) As List(Of Linha_Demonstrativo_Resultado)
        Dim Filial = Ordem(Detalhe_Filial)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
            Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                              M.Ordem_Filial = Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim)
        Dim Receita = If(Vendas.Sum(Function(M) CType(M.Preco_Final_Somado, Decimal?)), 0D)

        Dim Itens = From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                    Join M In Vendas On I.Ordem_Movimento Equals M.Ordem
                    Where Not I.Linha_Excluida AndAlso (Produto_Gratis OrElse I.Preco_Total_Com_Desconto > 0)
                    Select I
        Dim Custo As Decimal
        If Tipo_Tabela Then
            Dim Ordem_Tabela = Tabela.Ordem
            Custo = If((From I In Itens Join P In Contexto.Set(Of Prod_Serv_Precos)() On I.Ordem_Prod_Serv Equals P.Ordem_Prod_Serv
                        Where P.Ordem_Tabela_Preco = Ordem_Tabela Select CType(I.Quantidade * P.Preco, Decimal?)).Sum(), 0D)
        Else
            Dim Medio = Custo_Medio_Produto_Vendido
            Custo = If((From I In Itens Join P In Contexto.Set(Of Prod_Serv_Filial)() On I.Ordem_Prod_Serv Equals P.Ordem_Prod_Serv
                        Where P.Ordem_Filial = Filial Select CType(I.Quantidade * If(Medio, P.Preco_Custo_Medio, P.Preco_Custo), Decimal?)).Sum(), 0D)
        End If

        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim Taxas As Decimal = 0
        If Taxa_Cartoes Then
            Dim Cartoes = {Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio, Tipos_Conta.Cartoes}.
                Select(Function(T) Classe_Financeiro_Contas_Filtros_v2.Codigo(T)).ToList()
            Taxas = If(Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Filial = Filial AndAlso C.Pagar_Receber = Receber AndAlso Cartoes.Contains(C.Tipo) AndAlso
                                                                             C.Data_Emissao >= Inicio AndAlso C.Data_Emissao < Fim).
                       Sum(Function(C) CType(C.Valor_Taxa, Decimal?)), 0D)
        End If
        Dim Despesas = (From C In Contexto.Set(Of Financeiro_Contas)()
                        Group Join P In Contexto.Set(Of Plano_Contas3)() On C.Ordem_Plano_Contas3 Equals P.Ordem Into Planos = Group
                        From P In Planos.DefaultIfEmpty()
                        Where C.Ordem_Filial = Filial AndAlso C.Pagar_Receber = Pagar AndAlso C.Data_Pagamento >= Inicio AndAlso C.Data_Pagamento < Fim AndAlso
                              (P Is Nothing OrElse Not P.Nao_Mostrar_Relatorio)
                        Group C By Conta = If(P Is Nothing, "Sem conta", P.Nome) Into Total = Sum(C.Valor_Pago)
                        Select Conta, Total).ToList().
                        Select(Function(D) New KeyValuePair(Of String, Decimal)(D.Conta, D.Total)).ToList()
        Return Montar_Linhas(Periodo, Receita, Custo, Taxas, Despesas)
    End Function

    ''' <summary>Reads the statement (a block per month with Bloco "Mensal"); Terminou_Pesquisas follows.</summary>
    Public Overridable Sub Pesquisar_Resultados()
        Dim Inicio = Primeiro_Dia(DataI.Value), Fim = Primeiro_Dia(DataF.Value).AddMonths(1)
        Dim Lidas As New List(Of Linha_Demonstrativo_Resultado)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            If Bloco = Bloco_Mensal Then
                Dim Mes = Inicio
                While Mes < Fim
                    Lidas.AddRange(Resultado_Periodo(Contexto, Mes.ToString("MM/yyyy"), Mes, Mes.AddMonths(1)))
                    Mes = Mes.AddMonths(1)
                End While
            Else
                Lidas.AddRange(Resultado_Periodo(Contexto, Inicio.ToString("MM/yyyy") & " a " & Fim.AddMonths(-1).ToString("MM/yyyy"), Inicio, Fim))
            End If
        End Using
        Linhas = Lidas
        Avisar_Fim_Pesquisas()
    End Sub

    Protected Sub Avisar_Fim_Pesquisas()
        RaiseEvent Terminou_Pesquisas()
    End Sub

    ''' <summary>Opens the statement read, a block per period.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Demonstrativo de Resultados") With {.Campo_Grupo = "Periodo", .Titulo_Grupo = "Período: "}
        Layout.Coluna("Grupo", "Grupo").Coluna("Descricao", "Descrição").Coluna("Valor", "Valor", "N2").Coluna("Percentual", "% Receita", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Custo") With {
                             .Text = If(Tipo_Tabela, "Tabela " & If(Tabela Is Nothing, "", Tabela.Nome), If(Custo_Medio_Produto_Vendido, "Custo médio", "Preço de custo"))})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
