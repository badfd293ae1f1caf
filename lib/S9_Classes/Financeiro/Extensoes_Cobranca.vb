Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados

Namespace Extensoes

    ''' <summary>
    ''' What the collection step panels use besides their controllers: the check of the fields a panel requires
    ''' (Validar_Tabs), the context the changes of a step are kept in until written (Conexao.Entidade_Context, whose
    ''' RejectChanges drops them), and the postponement of the open steps of the accounts chosen.
    ''' </summary>
    Public Module Extensoes_Cobranca

        ''' <summary>The context the panels change rows in, written by SaveChanges.</summary>
        Public Class Conexao_Entidades
            Private _Entidade_Context As S9DbContext

            Public ReadOnly Property Entidade_Context As S9DbContext
                Get
                    If _Entidade_Context Is Nothing Then _Entidade_Context = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Return _Entidade_Context
                End Get
            End Property
        End Class

        Public ReadOnly Property Conexao As New Conexao_Entidades

        ''' <summary>Drops the changes not yet written: added rows leave the context, changed ones get their stored values back.</summary>
        <Extension>
        Public Sub RejectChanges(Contexto As DbContext)
            For Each Entrada In Contexto.ChangeTracker.Entries().ToList()
                Select Case Entrada.State
                    Case EntityState.Added
                        Entrada.State = EntityState.Detached
                    Case EntityState.Modified, EntityState.Deleted
                        Entrada.CurrentValues.SetValues(Entrada.OriginalValues)
                        Entrada.State = EntityState.Unchanged
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Every field given must be filled (text typed, a date or an item chosen); an empty one is marked with its
        ''' message. False when any is empty (the first empty one gets the focus).
        ''' </summary>
        Public Function Validar_Tabs(Tela As FrameworkElement, Campos As List(Of Control)) As Boolean
            Dim Primeiro_Vazio As Control = Nothing
            For Each Campo In If(Campos, New List(Of Control))
                Dim Vazio As Boolean
                If TypeOf Campo Is JaltaRioDatePicker Then
                    Vazio = Not DirectCast(Campo, JaltaRioDatePicker).SelectedDate.HasValue
                ElseIf TypeOf Campo Is TextBox Then
                    Vazio = String.IsNullOrWhiteSpace(DirectCast(Campo, TextBox).Text)
                ElseIf TypeOf Campo Is Primitives.Selector Then
                    Vazio = DirectCast(Campo, Primitives.Selector).SelectedItem Is Nothing
                End If
                If TypeOf Campo Is ICampoMensagemErro Then DirectCast(Campo, ICampoMensagemErro).Mensagem_Erro = If(Vazio, "Este campo deve ser preenchido.", "")
                If Vazio AndAlso Primeiro_Vazio Is Nothing Then Primeiro_Vazio = Campo
            Next
            If Primeiro_Vazio IsNot Nothing Then Primeiro_Vazio.Focus()
            Return Primeiro_Vazio Is Nothing
        End Function

        ''' <summary>
        ''' Moves the open step of each account given to the new date of the postponement, with its history, in
        ''' Conexao.Entidade_Context (written by its SaveChanges).
        ''' </summary>
        <Extension>
        Public Sub Prorrogar_Data_Prevista_Cobrancas_Passo(Cobrancas As IEnumerable(Of View_Financeiro_Cobranca_Passos), Passo As Classe_Cobranca_Manutencao_Prorrogar_Passo.Passo_Prorrogado)
            Passo.Validar()
            Dim Ordens = If(Cobrancas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).Select(Function(C) C.Ordem).ToList()
            If Ordens.Count = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta.")
            Dim Data = Passo.Prorrogado_Para.Value.Date
            For Each Aberto In Conexao.Entidade_Context.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso Not P.Concluido).ToList()
                Aberto.Data_Prevista = Data
                Aberto.Historico = Passo.Historico
            Next
        End Sub

    End Module

End Namespace
