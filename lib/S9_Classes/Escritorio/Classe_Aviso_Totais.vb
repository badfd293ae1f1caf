Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>The totals of the finance notices: cards to receive, cheques to deposit, payables and receivables.</summary>
Public Class Classe_Aviso_Totais
    Inherits BindableBase

    Private _Total_Cartoes_Receber, _Total_Cheques_Depositar, _Total_Contas_Pagar, _Total_Contas_Receber As Decimal

    Public Property Total_Cartoes_Receber As Decimal
        Get
            Return _Total_Cartoes_Receber
        End Get
        Set(value As Decimal)
            SetProperty(_Total_Cartoes_Receber, value)
        End Set
    End Property

    Public Property Total_Cheques_Depositar As Decimal
        Get
            Return _Total_Cheques_Depositar
        End Get
        Set(value As Decimal)
            SetProperty(_Total_Cheques_Depositar, value)
        End Set
    End Property

    Public Property Total_Contas_Pagar As Decimal
        Get
            Return _Total_Contas_Pagar
        End Get
        Set(value As Decimal)
            SetProperty(_Total_Contas_Pagar, value)
        End Set
    End Property

    Public Property Total_Contas_Receber As Decimal
        Get
            Return _Total_Contas_Receber
        End Get
        Set(value As Decimal)
            SetProperty(_Total_Contas_Receber, value)
        End Set
    End Property

    ''' <summary>Sums the lists of the four finance notices once their searches ended.</summary>
    Public Sub Pesquisas_Terminadas(Cartoes As IList, Cheques As IList, Contas_Pagar As IList, Contas_Receber As IList)
        Total_Cartoes_Receber = Soma(Cartoes)
        Total_Cheques_Depositar = Soma(Cheques)
        Total_Contas_Pagar = Soma(Contas_Pagar)
        Total_Contas_Receber = Soma(Contas_Receber)
    End Sub

    Public Shared Function Soma(Lista As IList) As Decimal
        If Lista Is Nothing Then Return 0D
        Return Lista.OfType(Of View_Contas_Receber_Pagar)().Sum(Function(L) L.Valor_Total)
    End Function

End Class
