Imports System.Collections.ObjectModel
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the collection of overdue receivables: the collection steps of the accounts of the branch and customer
''' chosen (all when none) whose due date (or the step's planned date, Filtro_Data) falls in the period, of the steps
''' chosen in Passos_Cobranca (all when none) and situation (Situacao: pending, done or all), grouped by customer or
''' by step (Visualizacao). Abrir_Relatorio reads them (it may run off the screen's thread) and opens the report on
''' the application's thread.
''' </summary>
Public Class Classe_Cobranca_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Filtros_Data
        Vencimento
        Data_Prevista
    End Enum

    Public Enum Visualizacoes
        Por_Cliente
        Por_Passo
    End Enum

    Public Enum Situacoes
        Pendentes
        Concluidos
        Todos
    End Enum

    ''' <summary>A step of the collection groups, offered to be chosen.</summary>
    Public Class Passo_Cobranca
        Inherits BindableBase

        Public Property Nome As String

        Private _Selecionado As Boolean
        Public Property Selecionado As Boolean
            Get
                Return _Selecionado
            End Get
            Set(value As Boolean)
                SetProperty(_Selecionado, value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Nome
        End Function
    End Class

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Filtros_Data As Filtros_Data() = {Filtros_Data.Vencimento, Filtros_Data.Data_Prevista}
    Public Property Filtro_Data As Filtros_Data = Filtros_Data.Vencimento

    Public ReadOnly Property Lista_Visualizacoes As Visualizacoes() = {Visualizacoes.Por_Cliente, Visualizacoes.Por_Passo}
    Public Property Visualizacao As Visualizacoes = Visualizacoes.Por_Cliente

    Public ReadOnly Property Lista_Situacoes As Situacoes() = {Situacoes.Pendentes, Situacoes.Concluidos, Situacoes.Todos}
    Public Property Situacao As Situacoes = Situacoes.Pendentes

    ''' <summary>The steps of the collection groups (by name), to choose from; none chosen: all of them.</summary>
    Public ReadOnly Property Passos_Cobranca As New ObservableCollection(Of Passo_Cobranca)

    ''' <summary>The steps read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Cobranca_Relatorio)

    Public Sub New()
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each Nome In Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().
                                 ToList().Select(Function(P) If(String.IsNullOrEmpty(P.Descricao), P.Sequencia.ToString(), P.Descricao)).Distinct().OrderBy(Function(N) N)
                    Passos_Cobranca.Add(New Passo_Cobranca With {.Nome = Nome})
                Next
            End Using
        Catch ex As Exception
            ' Without a database (the designer) the list stays empty: every step is read.
        End Try
    End Sub

    ''' <summary>Whether a step of the situation Concluido is listed under the situation chosen.</summary>
    Public Shared Function Na_Situacao(Concluido As Boolean, Situacao As Situacoes) As Boolean
        Return Situacao = Situacoes.Todos OrElse Concluido = (Situacao = Situacoes.Concluidos)
    End Function

    ''' <summary>Reads the collection steps of the filters (Lista).</summary>
    Public Sub Pesquisar()
        Validar_Periodo()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cli_For)
        Dim Por_Vencimento = Filtro_Data = Filtros_Data.Vencimento
        Dim Escolhidos = Passos_Cobranca.Where(Function(P) P.Selecionado).Select(Function(P) P.Nome).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Passos = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking().
                Where(Function(P) (Filial = 0 OrElse P.Ordem_Filial_Conta_Pagar = Filial) AndAlso (Cliente = 0 OrElse P.Ordem_Cli_For = Cliente) AndAlso
                                  ((Por_Vencimento AndAlso P.Data_Vencimento >= Inicio AndAlso P.Data_Vencimento < Fim) OrElse
                                   (Not Por_Vencimento AndAlso P.Data_Prevista >= Inicio AndAlso P.Data_Prevista < Fim))).
                ToList()
            Lista = (From P In Passos
                     Where Na_Situacao(P.Concluido, Situacao) AndAlso (Escolhidos.Count = 0 OrElse Escolhidos.Contains(P.Nome_Passo_Cobranca))
                     Order By P.Nome_Cliente, P.Data_Vencimento, P.Ordem_Conta_Pagar, P.Data_Prevista
                     Select New Linha_Cobranca_Relatorio With {
                         .Cliente = P.Nome_Cliente, .Conta = P.Descricao, .Vencimento = P.Data_Vencimento, .Valor = P.Valor_Base,
                         .Dias_Atraso = P.Dias_Atraso, .Passo = P.Nome_Passo_Cobranca, .Data_Prevista = P.Data_Prevista,
                         .Situacao = If(P.Concluido, "Concluído", "Pendente"), .Data_Conclusao = P.Data_Conclusao, .Historico = P.Historico}).ToList()
        End Using
    End Sub

    ''' <summary>Reads the steps of the filters and opens them, grouped by customer or by step, on the application's thread.</summary>
    Public Sub Abrir_Relatorio()
        Pesquisar()
        Dim Layout As New Modelo_Relatorio("Cobrança de Contas a Receber") With {.Paisagem = True}
        If Visualizacao = Visualizacoes.Por_Passo Then
            Layout.Campo_Grupo = "Passo"
            Layout.Titulo_Grupo = "Passo: "
            Layout.Coluna("Cliente", "Cliente")
        Else
            Layout.Campo_Grupo = "Cliente"
            Layout.Titulo_Grupo = "Cliente: "
            Layout.Coluna("Passo", "Passo")
        End If
        Layout.Coluna("Conta", "Conta").Coluna("Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Valor", "Valor", "N2", True).Coluna("Dias_Atraso", "Dias Atraso").
            Coluna("Data_Prevista", "Prevista", "dd/MM/yyyy").Coluna("Situacao", "Situação").Coluna("Data_Conclusao", "Concluída", "dd/MM/yyyy").Coluna("Historico", "Histórico")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio(If(Filtro_Data = Filtros_Data.Vencimento, "Vencimento", "Data prevista")) With {
                             .Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cli_For.Valor_Detalhe)
        Layout.Filtro("Situação", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Situacao))
        Layout.Filtro("Passos", String.Join(", ", Passos_Cobranca.Where(Function(P) P.Selecionado).Select(Function(P) P.Nome)))
        Dim Linhas = Lista
        Dim Abrir As Action = Sub()
                                  Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
                                  Relatorio.Abrir(Linhas, Layout)
                              End Sub
        If Application.Current IsNot Nothing AndAlso Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.Invoke(Abrir)
        Else
            Abrir()
        End If
    End Sub

End Class
