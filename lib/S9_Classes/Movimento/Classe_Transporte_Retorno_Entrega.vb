Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of a delivery trip: the sales the vehicle carried (View_Movimento_Entrega of
''' Ordem_Transporte, not returned yet) split into delivered (Lista_Entregue, each with whom it was
''' delivered to) and not delivered (Lista_Nao_Entregue, with the reason). Gravar writes the return:
''' the delivered ones dated Entregue_Em, the others freed from the trip to be dispatched again.
''' </summary>
Public Class Classe_Transporte_Retorno_Entrega
    Inherits S9Classe_Dados(Of View_Movimento_Entrega)

    Private _Ordem_Transporte As Integer
    Private _Notas As New List(Of View_Movimento_Entrega)
    Private _Entregue_Em As Date?

    Public Event Pesquisas_Concluidas(sender As Object, e As Pesquisa_ConcluidaEventArgs)
    Public Event Confirmacao_Concluida(ex As Exception, Sequencias_Entregues As IEnumerable(Of Integer))

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The trip returning; setting it reads its sales as stored (set again, what was typed on them is dropped).</summary>
    Public Property Ordem_Transporte As Integer
        Get
            Return _Ordem_Transporte
        End Get
        Set(value As Integer)
            _Ordem_Transporte = value
            Dim Erro As Exception = Nothing
            Try
                Dim Ordem = value
                Contexto_Lista = Nothing
                _Notas = Contexto_Lista.Set(Of View_Movimento_Entrega)().Where(Function(E) E.Ordem_Transporte = Ordem AndAlso Not E.Entregue_Em.HasValue).
                            OrderBy(Function(E) E.Sequencia).ToList()
                Atualiza()
            Catch ex As Exception
                Erro = ex
            End Try
            RaiseEvent Pesquisas_Concluidas(Me, New Pesquisa_ConcluidaEventArgs(_Notas.Count, _Notas, Erro))
        End Set
    End Property

    ''' <summary>The day the sales were delivered.</summary>
    Public Property Entregue_Em As Date?
        Get
            Return _Entregue_Em
        End Get
        Set(value As Date?)
            _Entregue_Em = value
            Envia_Propriedade_Alterada("Entregue_Em")
        End Set
    End Property

    ''' <summary>The reason chosen for the sales not delivered, or another one typed (Outro_Motivo_Descricao).</summary>
    Public Property Codigo_Motivo As String = ""
    Public Property Outro_Motivo_Descricao As String = ""

    Public ReadOnly Property Lista_Entregue As ObservableCollection(Of View_Movimento_Entrega)
        Get
            Return New ObservableCollection(Of View_Movimento_Entrega)(_Notas.Where(Function(N) Not Nao_Entregue(N)))
        End Get
    End Property

    Public ReadOnly Property Lista_Nao_Entregue As ObservableCollection(Of View_Movimento_Entrega)
        Get
            Return New ObservableCollection(Of View_Movimento_Entrega)(_Notas.Where(Function(N) Nao_Entregue(N)))
        End Get
    End Property

    Private Shared Function Nao_Entregue(Nota As View_Movimento_Entrega) As Boolean
        Return Not String.IsNullOrWhiteSpace(Nota.Motivo)
    End Function

    ''' <summary>Shows both lists again.</summary>
    Public Sub Atualiza()
        Envia_Propriedade_Alterada("Lista_Entregue")
        Envia_Propriedade_Alterada("Lista_Nao_Entregue")
    End Sub

    ''' <summary>Puts the sales given among the not delivered, with the reason chosen.</summary>
    Public Sub Altera_Para_Nao_Entregue(Notas As IEnumerable(Of View_Movimento_Entrega))
        Dim Motivo = If(String.IsNullOrWhiteSpace(Codigo_Motivo), Outro_Motivo_Descricao, Codigo_Motivo)
        If String.IsNullOrWhiteSpace(Motivo) Then Throw New Campo_Obrigatorio_Branco("Motivo", "Informe o motivo da não entrega.")
        For Each Nota In Notas
            Nota.Motivo = Motivo.Trim
            Nota.Entregue_Para = ""
        Next
    End Sub

    ''' <summary>Puts the sales given back among the delivered.</summary>
    Public Sub Altera_Para_Entregue(Notas As IEnumerable(Of View_Movimento_Entrega))
        For Each Nota In Notas
            Nota.Motivo = ""
        Next
    End Sub

    ''' <summary>The return needs the delivery day and, for each sale delivered, to whom.</summary>
    Public Sub Valida_Dados()
        Validar(Entregue_Em, _Notas)
    End Sub

    Public Shared Sub Validar(Entregue_Em As Date?, Notas As IEnumerable(Of View_Movimento_Entrega))
        If Notas.Any(Function(N) Not Nao_Entregue(N)) Then
            If Not Entregue_Em.HasValue Then Throw New Campo_Obrigatorio_Branco("Data da Entrega", "Informe a data da entrega.")
            If Notas.Any(Function(N) Not Nao_Entregue(N) AndAlso String.IsNullOrWhiteSpace(N.Entregue_Para)) Then
                Throw New Campo_Obrigatorio_Branco("Entregue Para", "Informe para quem cada nota foi entregue.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the return: the delivered sales dated, the others out of the trip. Confirmacao_Concluida
    ''' gives the delivered sales' numbers (or the error).
    ''' </summary>
    Public Sub Gravar()
        Try
            Valida_Dados()
            For Each Nota In _Notas
                If Nao_Entregue(Nota) Then
                    Nota.Ordem_Transporte = 0
                Else
                    Nota.Entregue_Em = Entregue_Em
                End If
            Next
            Contexto_Lista.SaveChanges()
        Catch ex As Exception
            RaiseEvent Confirmacao_Concluida(ex, Nothing)
            Throw
        End Try
        Dim Entregues = _Notas.Where(Function(N) Not Nao_Entregue(N)).Select(Function(N) N.Sequencia).ToList()
        _Notas = New List(Of View_Movimento_Entrega)
        RaiseEvent Confirmacao_Concluida(Nothing, Entregues)
    End Sub

End Class
