Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The documents maintenance: finds the stored documents (View_Documentos) in bulk, newest first, and deletes
''' them (with their permissions, as the documents register does) or changes their dates. The search's rows are the
''' documents marked for the automatic removal.
''' </summary>
Public Class Classe_Documentos_Manutencao
    Inherits S9Classe_Dados(Of View_Documentos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The employee whose documents are listed (0: every employee's).</summary>
    Public Property Ordem_Funcionario As Integer

    ''' <summary>Only the documents whose date to change (Data_Alterar) has passed (the search's "Vencidas").</summary>
    Public Property Somente_Vencidas As Boolean

    ''' <summary>The documents found by the last search, as the grid lists them.</summary>
    Public ReadOnly Property Colecao_View_Documentos As ObservableCollection(Of View_Documentos)
        Get
            If Lista Is Nothing Then Return New ObservableCollection(Of View_Documentos)
            Return New ObservableCollection(Of View_Documentos)(Lista.Cast(Of View_Documentos)())
        End Get
    End Property

    ''' <summary>The document selected in the grid (its Data_Alterar holds the new date of a date change).</summary>
    Private _View_Documentos As View_Documentos
    Public Property View_Documentos As View_Documentos
        Get
            Return _View_Documentos
        End Get
        Set(value As View_Documentos)
            SetProperty(_View_Documentos, value)
        End Set
    End Property

    ''' <summary>How many documents the last search found, per kind of document (Carta, E-mail, ...).</summary>
    Private _Resumo As New Dictionary(Of String, Integer)
    Public ReadOnly Property Resumo As Dictionary(Of String, Integer)
        Get
            Return _Resumo
        End Get
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Funcionario = Ordem_Funcionario
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Documentos)().AsQueryable()
        If Funcionario <> 0 Then Consulta = Consulta.Where(Function(D) D.Ordem_Funcionario = Funcionario)
        If Somente_Vencidas Then
            Dim Hoje = Date.Today
            Consulta = Consulta.Where(Function(D) D.Data_Alterar < Hoje)
        End If
        Return Consulta.OrderByDescending(Function(D) D.Data_Cadastro).ThenByDescending(Function(D) D.Ordem)
    End Function

    ''' <summary>Searches the documents, each with the login of the employee who stored it and the operation of its movement.</summary>
    Public Overrides Sub Pesquisar()
        MyBase.Pesquisar()
        Dim Documentos = Colecao_View_Documentos.ToList()
        If Documentos.Count > 0 Then
            Dim Ordens_Funcionarios = Documentos.Select(Function(D) D.Ordem_Funcionario).Distinct().ToList()
            Dim Ordens_Movimentos = Documentos.Select(Function(D) D.Ordem_Movimento).Where(Function(M) M <> 0).Distinct().ToList()
            Dim Logins = Contexto_Lista.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens_Funcionarios.Contains(F.Ordem)).
                Select(Function(F) New With {F.Ordem, F.Apelido}).ToList().ToDictionary(Function(F) F.Ordem, Function(F) F.Apelido)
            Dim Nomes_Operacoes = (From P In Contexto_Lista.Set(Of View_Movimento_Pesquisa)() Join O In Contexto_Lista.Set(Of Operacoes)() On P.Ordem_Operacao Equals O.Ordem
                                   Where Ordens_Movimentos.Contains(P.Ordem_Movimento) Select P.Ordem_Movimento, O.Nome).ToList().
                GroupBy(Function(O) O.Ordem_Movimento).ToDictionary(Function(G) G.Key, Function(G) G.First().Nome)
            For Each Documento In Documentos
                Documento.Login_Usuario = If(Logins.ContainsKey(Documento.Ordem_Funcionario), Logins(Documento.Ordem_Funcionario), "")
                Documento.Operacao = If(Nomes_Operacoes.ContainsKey(Documento.Ordem_Movimento), Nomes_Operacoes(Documento.Ordem_Movimento), "")
            Next
        End If
        Envia_Propriedade_Alterada("Colecao_View_Documentos")
    End Sub

    ''' <summary>Counts the documents found per kind of document.</summary>
    Public Sub Carrega_Dados_Resumo()
        _Resumo = Colecao_View_Documentos.GroupBy(Function(D) If(D.Tipo, "")).ToDictionary(Function(G) G.Key, Function(G) G.Count())
        Envia_Propriedade_Alterada("Resumo")
    End Sub

    ''' <summary>Deletes every document the search found (the marked ones) and searches again.</summary>
    Public Sub Apagar_Marcados_Automatico()
        Dim Marcados = Colecao_View_Documentos.ToList()
        If Marcados.Count = 0 Then Throw New Campo_Incorreto("Documentos", "Nenhum documento marcado para remover. Faça a busca dos documentos antes.")
        Apagar_Documentos_Selecionados(Marcados)
    End Sub

    ''' <summary>Deletes the documents with their permissions and searches again.</summary>
    Public Sub Apagar_Documentos_Selecionados(Documentos As List(Of View_Documentos))
        If Documentos Is Nothing OrElse Documentos.Count = 0 Then Throw New Campo_Incorreto("Documentos", "Selecione ao menos um documento para ser removido.")
        Using Registro As New Classe_Documentos
            For Each Documento In Documentos
                If Registro.Acha1(Documento.Ordem) Then Registro.Apagar_Linha()
            Next
        End Using
        Pesquisar()
    End Sub

    ''' <summary>Gives the documents the date to change typed on the selected one (View_Documentos.Data_Alterar).</summary>
    Public Sub Alterar_Documentos_Data_Selecionada(Documentos As List(Of View_Documentos))
        If Documentos Is Nothing OrElse Documentos.Count = 0 Then Throw New Campo_Incorreto("Documentos", "Selecione ao menos um documento para alterar a data.")
        Dim Nova_Data = If(View_Documentos Is Nothing, Nothing, View_Documentos.Data_Alterar)
        If Not Nova_Data.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Alterar")
        Dim Ordens = Documentos.Select(Function(D) D.Ordem).ToList()
        For Each Documento In Contexto_Linha.Set(Of View_Documentos)().Where(Function(D) Ordens.Contains(D.Ordem)).ToList()
            Documento.Data_Alterar = Nova_Data.Value
        Next
        Contexto_Linha.SaveChanges()
    End Sub

End Class
