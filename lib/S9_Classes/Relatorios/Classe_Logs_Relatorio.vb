Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the activity log (Log_Geral): what was done in a period, of the branch and employee
''' chosen (all when none); the filters by module and by station (Corporate) narrow it further.
''' Tipo_Relatorio "Analítico" lists each entry, "Sintético" counts them by employee and module.
''' </summary>
Public Class Classe_Logs_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Date.Today, Date.Today)
    End Sub

    Public Const Analitico As String = "Analítico"
    Public Const Sintetico As String = "Sintético"

    Private _Modulo As String = ""
    Private _Nome_Estacao As String = ""
    Private _Tipo_Relatorio As String = Analitico
    Private _Impressao_Relatorio As Impressao_Relatorio = Impressao_Relatorio.Original

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Lista_Tipos_Relatorio As String() = {Analitico, Sintetico}
    ''' <summary>The stations (computers) that wrote to the log (Adicionar_Estacoes).</summary>
    Public ReadOnly Property Lista_Estacoes As New ObjectModel.ObservableCollection(Of String)

    Public Property Modulo As String
        Get
            Return _Modulo
        End Get
        Set(value As String)
            SetProperty(_Modulo, value)
        End Set
    End Property

    Public Property Nome_Estacao As String
        Get
            Return _Nome_Estacao
        End Get
        Set(value As String)
            SetProperty(_Nome_Estacao, value)
        End Set
    End Property

    Public Property Tipo_Relatorio As String
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As String)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    Public Property Impressao_Relatorio As Impressao_Relatorio
        Get
            Return _Impressao_Relatorio
        End Get
        Set(value As Impressao_Relatorio)
            SetProperty(_Impressao_Relatorio, value)
        End Set
    End Property

    ''' <summary>The log entries read by the last search.</summary>
    Public Property Linhas As New List(Of Log_Geral)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Lists the stations that wrote to the log, by name.</summary>
    Public Sub Adicionar_Estacoes()
        Lista_Estacoes.Clear()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Estacao In Contexto.Set(Of Log_Geral)().Select(Function(L) L.Computador).Where(Function(C) C IsNot Nothing AndAlso C <> "").Distinct().OrderBy(Function(C) C).ToList()
                Lista_Estacoes.Add(Estacao)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Dates required, the final not before the first; the filters by module and station refused
    ''' (Campo_Corporate) unless the licence grants the Corporate edition.
    ''' </summary>
    Public Sub Validar()
        Validar_Periodo()
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Not String.IsNullOrWhiteSpace(Modulo) Then Throw New Campo_Corporate("Módulo", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Not String.IsNullOrWhiteSpace(Nome_Estacao) Then Throw New Campo_Corporate("Nome da Estação", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
    End Sub

    ''' <summary>The entries of the filters, the oldest first.</summary>
    Private Function Ler_Logs() As List(Of Log_Geral)
        Dim Filial = Ordem(Detalhe_Filial), Funcionario = Ordem(Detalhe_Funcionario)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Do_Modulo = If(Modulo, "").Trim(), Da_Estacao = If(Nome_Estacao, "").Trim()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Log_Geral)().AsNoTracking().
                Where(Function(L) L.Data_Hora >= Inicio AndAlso L.Data_Hora < Fim AndAlso (Filial = 0 OrElse L.Ordem_Filial = Filial) AndAlso
                                  (Funcionario = 0 OrElse L.Ordem_Funcionario = Funcionario) AndAlso
                                  (Do_Modulo = "" OrElse L.Modulo = Do_Modulo) AndAlso (Da_Estacao = "" OrElse L.Computador = Da_Estacao)).
                OrderBy(Function(L) L.Data_Hora).ToList()
        End Using
    End Function

    ''' <summary>Validates the filters and reads the entries; Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Log()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Linhas = Ler_Logs()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Validates the filters and reads the entries away from the screen's thread.</summary>
    Public Async Function Pesquisar_Logs() As Task
        Validar()
        Linhas = Await Task.Run(Function() Ler_Logs())
    End Function

    ''' <summary>The entries counted by employee and module, the busiest first.</summary>
    Public Shared Function Resumir(Logs As IEnumerable(Of Log_Geral), Nomes As IDictionary(Of Integer, String)) As List(Of Linha_Resumo_Log)
        Return (From L In Logs
                Group L By L.Ordem_Funcionario, L.Modulo Into Quantidade = Count()
                Select New Linha_Resumo_Log With {.Funcionario = If(Nomes.ContainsKey(Ordem_Funcionario), Nomes(Ordem_Funcionario), CStr(Ordem_Funcionario)),
                                                  .Modulo = Modulo, .Quantidade = Quantidade}).
               OrderByDescending(Function(R) R.Quantidade).ThenBy(Function(R) R.Funcionario).ToList()
    End Function

    ''' <summary>Opens the report of the entries read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Relatório de Logs")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Funcionário", Detalhe_Funcionario.Valor_Detalhe)
        Layout.Filtro("Módulo", Modulo)
        Layout.Filtro("Estação", Nome_Estacao)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Dim Nomes As Dictionary(Of Integer, String)
        Dim Ordens = Linhas.Select(Function(L) L.Ordem_Funcionario).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Nomes = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).ToDictionary(Function(F) F.Ordem, Function(F) F.Apelido)
        End Using
        If Tipo_Relatorio = Sintetico Then
            Layout.Coluna("Funcionario", "Funcionário").Coluna("Modulo", "Módulo").Coluna("Quantidade", "Registros", "N0", True)
            Relatorio.Abrir(Resumir(Linhas, Nomes), Layout)
        Else
            Layout.Paisagem = True
            Layout.Coluna("Data_Hora", "Data", "dd/MM/yyyy HH:mm:ss").Coluna("Funcionario", "Funcionário").Coluna("Computador", "Estação").
                Coluna("Modulo", "Módulo").Coluna("Tela", "Tela").Coluna("Acao", "Ação").Coluna("Descricao", "Descrição")
            Relatorio.Abrir(Linhas.Select(Function(L) New With {L.Data_Hora, .Funcionario = If(Nomes.ContainsKey(L.Ordem_Funcionario), Nomes(L.Ordem_Funcionario), ""),
                                                                L.Computador, L.Modulo, L.Tela, L.Acao, L.Descricao}).ToList(), Layout)
        End If
    End Sub

End Class
