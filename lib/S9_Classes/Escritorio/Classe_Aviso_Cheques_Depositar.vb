Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>Cheques received by the branch, open, whose date to deposit (due date) is up to today (the cheques to deposit notice).</summary>
Public Class Classe_Aviso_Cheques_Depositar
    Inherits Classe_Aviso_Financeiro

    Protected Overrides Function Filtrar(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Codigo(Pagar_Receber.Receber)
        Return Contas.Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Cheque_Numero IsNot Nothing AndAlso C.Cheque_Numero <> "")
    End Function

    Private _Cheque_Selecionado As View_Contas_Receber_Pagar

    Public ReadOnly Property Total_Cheques_Depositar As Decimal
        Get
            Return Total
        End Get
    End Property

    ''' <summary>The cheque the user picked in the notice.</summary>
    Public Property Cheque_Selecionado As View_Contas_Receber_Pagar
        Get
            Return _Cheque_Selecionado
        End Get
        Set(value As View_Contas_Receber_Pagar)
            SetProperty(_Cheque_Selecionado, value)
        End Set
    End Property

    Public Function Preencher_Lista_Cheques_Depositar_Async(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos) As Task
        Return Atualizar_Aviso()
    End Function

    Public ReadOnly Property Lista_Cheques_Depositar As IList
        Get
            Return Lista
        End Get
    End Property

End Class
