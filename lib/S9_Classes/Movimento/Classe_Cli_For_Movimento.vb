Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The customer or supplier of a movement: a Classe_Cli_For that finds the person by code or key
''' among the active rows, as a movement may only be made for an active one.
''' </summary>
Public Class Classe_Cli_For_Movimento
    Inherits Classe_Cli_For

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reads the active customer or supplier of the code into Linha. The other arguments (the
    ''' screen's search of overdue accounts) are kept for the callers.
    ''' </summary>
    Public Function Acha1_Movimento_Codigo(Codigo As Object, Optional Tela As Object = Nothing, Optional Pesquisar_Contas_Atrasadas As Boolean = False, Optional Prazo_Dias_Atraso As Integer = 0, Optional Somente_Ativos As Boolean = True) As Boolean
        Contas_Atrasadas = 0
        If Codigo Is Nothing OrElse Not IsNumeric(Codigo) Then Return False
        If Not Acha1(CLng(Codigo), Somente_Ativos, False) Then Return False
        If Pesquisar_Contas_Atrasadas Then
            Carencia_Atraso = Prazo_Dias_Atraso
            Contas_Atrasadas = Query_Contas_Atrasadas.Count
        End If
        Return True
    End Function

    ''' <summary>Days after the due date before an open receivable counts as overdue.</summary>
    Public Property Carencia_Atraso As Integer

    ''' <summary>How many overdue receivables the customer has (set from Query_Contas_Atrasadas).</summary>
    Public Property Contas_Atrasadas As Integer

    ''' <summary>
    ''' The customer's (Linha) receivables still open whose due date, plus Carencia_Atraso days, has
    ''' passed.
    ''' </summary>
    Public ReadOnly Property Query_Contas_Atrasadas As IQueryable(Of Financeiro_Contas)
        Get
            Dim Ordem_Cli_For = If(Linha Is Nothing, 0, Linha.Ordem)
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Limite = Date.Today.AddDays(-Carencia_Atraso)
            Return Contexto_Lista.Set(Of Financeiro_Contas)().
                Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso C.Data_Vencimento < Limite)
        End Get
    End Property


    ''' <summary>Reads the customer or supplier of the key into Linha.</summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer) As Boolean
        Return Acha1(Ordem, False, True)
    End Function

End Class
