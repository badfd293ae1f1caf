Imports System.IO
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Exports the exit movements of the branch (Detalhe_Filial, required) and operation (Detalhe_Operacao, any when none)
''' chosen, by number (Seq_Inicial to Seq_Final, open where blank) or by period (Data_Inicial to Data_Final), to the
''' folder Caminho_Exportacao: one file per movement (Arquivo_Saida, the rows serialized as XML into Saida_&lt;Ordem&gt;.xml).
''' With Reset_Saidas the folder's files of an earlier export are removed first.
''' </summary>
Public Class Classe_Movimento_Exporta_Saidas
    Inherits BindableBase

    ''' <summary>How the exits are chosen: by number or by period.</summary>
    Public Enum Tipos_Selecao
        Sequencia
        Periodo
    End Enum

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Selecao As Tipos_Selecao() = {Tipos_Selecao.Sequencia, Tipos_Selecao.Periodo}

    Private _Selecao As Tipos_Selecao
    Public Property Selecao As Tipos_Selecao
        Get
            Return _Selecao
        End Get
        Set(value As Tipos_Selecao)
            SetProperty(_Selecao, value)
        End Set
    End Property

    Private _Seq_Inicial As Integer?
    Public Property Seq_Inicial As Integer?
        Get
            Return _Seq_Inicial
        End Get
        Set(value As Integer?)
            SetProperty(_Seq_Inicial, value)
        End Set
    End Property

    Private _Seq_Final As Integer?
    Public Property Seq_Final As Integer?
        Get
            Return _Seq_Final
        End Get
        Set(value As Integer?)
            SetProperty(_Seq_Final, value)
        End Set
    End Property

    Private _Data_Inicial As Date? = Date.Today
    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Private _Data_Final As Date? = Date.Today
    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    Private _Caminho_Exportacao As String = ""
    Public Property Caminho_Exportacao As String
        Get
            Return _Caminho_Exportacao
        End Get
        Set(value As String)
            SetProperty(_Caminho_Exportacao, value)
        End Set
    End Property

    Private _Reset_Saidas As Boolean
    ''' <summary>The next export first removes the folder's exit files of an earlier one.</summary>
    Public Property Reset_Saidas As Boolean
        Get
            Return _Reset_Saidas
        End Get
        Set(value As Boolean)
            SetProperty(_Reset_Saidas, value)
        End Set
    End Property

    ''' <summary>
    ''' Writes the exits chosen into the folder off the screen's thread. True when some were written; otherwise the
    ''' reason is shown and False returned.
    ''' </summary>
    Public Async Function Efetivar_Movimento() As Task(Of Boolean)
        Try
            Dim Quantidade = Await Task.Run(
                Function()
                    Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                        Return Gravar_Saidas(Contexto.Set(Of Movimento)().AsNoTracking(), Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking(),
                                             Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsNoTracking())
                    End Using
                End Function)
            If Quantidade = 0 Then Throw New Campo_Incorreto("Saidas", "Nenhuma saída encontrada na seleção informada.")
            Return True
        Catch ex As Exception
            S9_Mensagens.Mensagem_Aviso(ex.Message, 400, 200)
            Return False
        End Try
    End Function

    ''' <summary>Writes one file per exit of the rows given that the choice takes (in number order); the number written.</summary>
    Public Function Gravar_Saidas(Movimentos As IQueryable(Of Movimento), Pesquisas As IQueryable(Of View_Movimento_Pesquisa),
                                  Itens As IQueryable(Of View_Movimento_Prod_Serv), Recebimentos As IQueryable(Of Financeiro_Formas_Recebimento_Pagamento_v2)) As Integer
        Dim Filial = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Detalhe_Filial), Operacao = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Detalhe_Operacao)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Informe a filial.")
        If String.IsNullOrWhiteSpace(Caminho_Exportacao) Then Throw New Campo_Obrigatorio_Branco("Caminho_Exportacao", "Informe a pasta da exportação.")
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Consulta = Movimentos.Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso M.Ordem_Filial = Filial AndAlso
                                            (Operacao = 0 OrElse Pesquisas.Any(Function(V) V.Ordem_Movimento = M.Ordem AndAlso V.Ordem_Operacao = Operacao)))
        If Selecao = Tipos_Selecao.Sequencia Then
            Dim Inicial = If(Seq_Inicial, 0), Final = If(Seq_Final, Integer.MaxValue)
            Consulta = Consulta.Where(Function(M) M.Sequencia >= Inicial AndAlso M.Sequencia <= Final)
        Else
            If Data_Inicial Is Nothing OrElse Data_Final Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data_Inicial", "Informe o período.")
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(M) M.Data >= Inicio AndAlso M.Data < Fim)
        End If
        If Reset_Saidas AndAlso Directory.Exists(Caminho_Exportacao) Then
            For Each Anterior In Directory.GetFiles(Caminho_Exportacao, "Saida_*.xml")
                File.Delete(Anterior)
            Next
        End If
        Dim Lista = Consulta.OrderBy(Function(M) M.Sequencia).ToList()
        For Each M In Lista
            Dim Ordem = M.Ordem
            Dim Arquivo As New Arquivo_Saida With {.Movimento = M, .Pesquisa = Pesquisas.FirstOrDefault(Function(V) V.Ordem_Movimento = Ordem),
                                                   .Itens = Itens.Where(Function(I) I.Ordem_Movimento = Ordem).OrderBy(Function(I) I.Numero_Linha).ToList(),
                                                   .Recebimentos = Recebimentos.Where(Function(R) R.Ordem_Movimento = Ordem).ToList()}
            Arquivo.Gravar(Caminho_Exportacao)
        Next
        Return Lista.Count
    End Function

End Class
