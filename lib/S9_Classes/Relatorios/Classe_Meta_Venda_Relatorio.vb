Imports System.Globalization
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of a sales goal (Corporate edition): for each seller of the goal chosen (Meta; or the one seller chosen),
''' the goal, what the seller sold in the branch (the sales branch, or the branch chosen) from the first to the last day
''' of sales counted, the share reached, what is missing and what must be sold each day left until the goal's last
''' day, holidays taken out. Calcula_Datas fills those days from the goal's period: sales counted from its first day to
''' today (Detalhe_Incluir "S") or yesterday, and the branch's holidays in the days left; the screen may change them.
''' Pesquisar_Meta reads the sellers and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Meta_Venda_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Brasil As New CultureInfo("pt-BR")

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Venda As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The goals (Meta_Venda), by key, described with their period.</summary>
    Private _Metas_Vendas As New Dictionary(Of Integer, String)
    Public Property Metas_Vendas As Dictionary(Of Integer, String)
        Get
            Return _Metas_Vendas
        End Get
        Set(value As Dictionary(Of Integer, String))
            SetProperty(_Metas_Vendas, value)
        End Set
    End Property
    Private ReadOnly _Periodos As New Dictionary(Of Integer, Tuple(Of Date?, Date?, Integer))

    Private _Meta As Integer
    Public Property Meta As Integer
        Get
            Return _Meta
        End Get
        Set(value As Integer)
            SetProperty(_Meta, value)
        End Set
    End Property

    ''' <summary>The goal's first day.</summary>
    Public ReadOnly Property Detalhe_Data_Vigencia_Inicio_Mes_Atual As New Valor_Meta_Venda
    ''' <summary>The goal's last day.</summary>
    Public ReadOnly Property Detalhe_Data_Vigencia_Fim_Mes_Anterior As New Valor_Meta_Venda
    ''' <summary>The first day of the sales counted.</summary>
    Public ReadOnly Property Detalhe_Inicio_Venda_Mes_Atual As New Valor_Meta_Venda
    ''' <summary>The last day of the sales counted.</summary>
    Public ReadOnly Property Detalhe_Fim_Venda_Mes_Atual As New Valor_Meta_Venda
    ''' <summary>How many holidays fall in the days left.</summary>
    Public ReadOnly Property Detalhe_Feriados As New Valor_Meta_Venda
    ''' <summary>"S": today's sales are counted (and today is not a day left).</summary>
    Public ReadOnly Property Detalhe_Incluir As New Valor_Meta_Venda With {.Valor_Salvar = "N"}

    ''' <summary>The sellers read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Meta_Venda)

    Public Sub New()
        AddHandler Detalhe_Incluir.PropertyChanged, Sub() Calcula_Datas()
    End Sub

    ''' <summary>Lists the goals, the latest first, and chooses the one in force today (else the latest).</summary>
    Public Sub Adiciona_Metas()
        Dim Metas As New Dictionary(Of Integer, String)
        _Periodos.Clear()
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each M In Contexto.Set(Of Meta_Venda)().AsNoTracking().OrderByDescending(Function(X) X.Periodo_Inicio).ToList()
                    Metas(M.Ordem) = M.Descricao & " (" & Data_Texto(M.Periodo_Inicio) & " a " & Data_Texto(M.Periodo_Fim) & ")"
                    _Periodos(M.Ordem) = Tuple.Create(M.Periodo_Inicio, M.Periodo_Fim, M.Ordem_Filial)
                Next
            End Using
        Catch ex As Exception
            ' Without a database (the designer) no goal is offered.
        End Try
        Metas_Vendas = Metas
        Dim Hoje = Date.Today
        Meta = _Periodos.Where(Function(P) P.Value.Item1 <= Hoje AndAlso P.Value.Item2 >= Hoje).Select(Function(P) P.Key).
            DefaultIfEmpty(_Periodos.Keys.FirstOrDefault()).First()
    End Sub

    Private Shared Function Data_Texto(Data As Date?) As String
        Return If(Data.HasValue, Data.Value.ToString("dd/MM/yyyy"), "")
    End Function

    Private Shared Function Ler_Data(Valor As Object) As Date?
        If TypeOf Valor Is Date Then Return CDate(Valor).Date
        Dim D As Date
        If Valor IsNot Nothing AndAlso Date.TryParse(Valor.ToString(), Brasil, DateTimeStyles.None, D) Then Return D.Date
        Return Nothing
    End Function

    ''' <summary>The days left after the last day of sales up to the goal's last day, the holidays taken out (never below 0).</summary>
    Public Shared Function Dias_Restantes(Fim_Vendas As Date, Fim_Meta As Date, Feriados As Integer) As Integer
        Return Math.Max(0, CInt((Fim_Meta.Date - Fim_Vendas.Date).TotalDays) - Feriados)
    End Function

    ''' <summary>A seller's line: the share of the goal reached, what is missing and what is needed per day left.</summary>
    Public Shared Function Nova_Linha(Vendedor As String, Valor_Meta As Decimal, Vendido As Decimal, Dias As Integer) As Linha_Meta_Venda
        Dim Falta = Math.Max(0D, Valor_Meta - Vendido)
        Return New Linha_Meta_Venda With {.Vendedor = Vendedor, .Meta = Valor_Meta, .Vendido = Vendido,
                                          .Percentual = If(Valor_Meta = 0, 0, Math.Round(Vendido * 100 / Valor_Meta, 2)), .Falta = Falta,
                                          .Por_Dia = If(Dias <= 0, Falta, Math.Round(Falta / Dias, 2))}
    End Function

    ''' <summary>Fills the goal's days, the days of sales counted and the holidays in the days left, from the goal chosen.</summary>
    Public Sub Calcula_Datas()
        If Not _Periodos.ContainsKey(Meta) Then Exit Sub
        Dim Periodo = _Periodos(Meta)
        If Not Periodo.Item1.HasValue OrElse Not Periodo.Item2.HasValue Then Exit Sub
        Dim Inicio = Periodo.Item1.Value.Date, Fim = Periodo.Item2.Value.Date
        Dim Incluir = CStr(If(Detalhe_Incluir.Valor_Salvar, "N")).ToUpperInvariant() = "S"
        Dim Ultimo = If(Incluir, Date.Today, Date.Today.AddDays(-1))
        If Ultimo > Fim Then Ultimo = Fim
        If Ultimo < Inicio Then Ultimo = Inicio
        Detalhe_Data_Vigencia_Inicio_Mes_Atual.Valor_Salvar = Data_Texto(Inicio)
        Detalhe_Data_Vigencia_Fim_Mes_Anterior.Valor_Salvar = Data_Texto(Fim)
        Detalhe_Inicio_Venda_Mes_Atual.Valor_Salvar = Data_Texto(Inicio)
        Detalhe_Fim_Venda_Mes_Atual.Valor_Salvar = Data_Texto(Ultimo)
        Dim Filial = Periodo.Item3
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim De = Ultimo.AddDays(1), Ate = Fim.AddDays(1)
                Detalhe_Feriados.Valor_Salvar = CStr(Contexto.Set(Of Feriados)().Count(Function(F) (F.Ordem_Filial = 0 OrElse F.Ordem_Filial = Filial) AndAlso
                                                                                           F.Data_Feriado >= De AndAlso F.Data_Feriado < Ate))
            End Using
        Catch ex As Exception
            Detalhe_Feriados.Valor_Salvar = "0"
        End Try
    End Sub

    ''' <summary>Following one's own goal: the branch and seller are the employee logged in and the branch in use.</summary>
    Public Sub Preenche_Filial_Funcionario()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Valor_Salvar = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        If Ambiente.Usuario_Atual.Instancia IsNot Nothing Then Detalhe_Vendedor.Valor_Salvar = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>Reads the goal's sellers with what they sold (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Meta()
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Meta de Venda", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        If Not _Periodos.ContainsKey(Meta) Then Throw New Campo_Obrigatorio_Branco("Meta de Venda", "Escolha a meta de venda.")
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Dim Inicio = Ler_Data(Detalhe_Inicio_Venda_Mes_Atual.Valor_Salvar), Fim_Vendas = Ler_Data(Detalhe_Fim_Venda_Mes_Atual.Valor_Salvar)
        Dim Fim_Meta = Ler_Data(Detalhe_Data_Vigencia_Fim_Mes_Anterior.Valor_Salvar)
        If Not Inicio.HasValue OrElse Not Fim_Vendas.HasValue OrElse Not Fim_Meta.HasValue Then
            Throw New Campo_Incorreto("Datas", "Informe as datas no formato dd/mm/aaaa.")
        End If
        Dim Feriados As Integer
        Integer.TryParse(CStr(If(Detalhe_Feriados.Valor_Salvar, "0")), Feriados)
        Dim Dias = Dias_Restantes(Fim_Vendas.Value, Fim_Meta.Value, Feriados)
        Dim Ordem_Meta = Meta, Vendedor = Chave_Filtro(Detalhe_Vendedor)
        Dim Filial = If(Chave_Filtro(Detalhe_Filial_Venda) <> 0, Chave_Filtro(Detalhe_Filial_Venda), Chave_Filtro(Detalhe_Filial))
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim De = Inicio.Value, Ate = Fim_Vendas.Value.AddDays(1)
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Metas = Contexto.Set(Of View_Meta_Funcionarios)().AsNoTracking().
                    Where(Function(M) M.Ordem_Meta = Ordem_Meta AndAlso (Vendedor = 0 OrElse M.Ordem_Funcionario = Vendedor)).ToList()
                Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                    Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso M.Ordem_Filial = Filial AndAlso
                                      M.Data >= De AndAlso M.Data < Ate).
                    GroupBy(Function(M) M.Ordem_Vendedor1).Select(Function(G) New With {.Vendedor = G.Key, .Total = G.Sum(Function(M) M.Preco_Final_Somado)}).
                    ToDictionary(Function(X) X.Vendedor, Function(X) X.Total)
                Lista = Metas.OrderBy(Function(M) M.Apelido).
                    Select(Function(M) Nova_Linha(M.Codigo & " - " & M.Apelido, M.Meta, If(Vendas.ContainsKey(M.Ordem_Funcionario), Vendas(M.Ordem_Funcionario), 0D), Dias)).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro))
    End Sub

    ''' <summary>Prints the sellers read, under the goal's description, with the totals.</summary>
    Public Sub Abrir_Relatorio(Descricao_Meta As String)
        Dim Layout As New Modelo_Relatorio("Metas de Vendas")
        Layout.Coluna("Vendedor", "Vendedor").Coluna("Meta", "Meta", "N2", True).Coluna("Vendido", "Vendido", "N2", True).
            Coluna("Percentual", "% Atingido", "N2").Coluna("Falta", "Falta", "N2", True).Coluna("Por_Dia", "Necessário por Dia", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Meta") With {.Text = Descricao_Meta})
        Layout.Cabecalho.Add(New Campo_Relatorio("Vendas de") With {.Text = CStr(Detalhe_Inicio_Venda_Mes_Atual.Valor_Salvar) & " a " & CStr(Detalhe_Fim_Venda_Mes_Atual.Valor_Salvar)})
        Layout.Cabecalho.Add(New Campo_Relatorio("Feriados até o fim") With {.Text = CStr(Detalhe_Feriados.Valor_Salvar)})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Filial das Vendas", Detalhe_Filial_Venda.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
