Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The simulation of discounting titles (cheques, invoices) at a bank on Data_Troca: each title costs its value
''' times Taxa_Juros_Mensal % a month for the days until it falls due (a 30-day month, none when already due), plus
''' Tarifa_Por_Titulo; Valor_Total_Descontos is what the bank keeps, Valor_Liquido what it pays.
''' </summary>
Public Class Classe_Financeiro_Simulador_Desconto
    Inherits BindableBase

    Private _Contas As New List(Of IFinanceiro_Contas)
    Private _Calculado As Boolean

    Public Property Data_Troca As Date? = Date.Today
    Public Property Taxa_Juros_Mensal As Decimal
    Public Property Tarifa_Por_Titulo As Decimal
    Public Property Valor_Total_Titulos As Decimal
    Public Property Valor_Total_Descontos As Decimal
    Public Property Prazo_Medio As Decimal

    ''' <summary>The simulation was run with the titles and rates given (False asks for it again).</summary>
    Public Property Calculado As Boolean
        Get
            Return _Calculado
        End Get
        Set(value As Boolean)
            SetProperty(_Calculado, value)
        End Set
    End Property

    Public ReadOnly Property Valor_Liquido As Decimal
        Get
            Return Valor_Total_Titulos - Valor_Total_Descontos
        End Get
    End Property

    ''' <summary>The titles to discount.</summary>
    Public Sub Informar_Contas(Contas As IEnumerable)
        _Contas = Contas.Cast(Of IFinanceiro_Contas)().ToList()
        Calculado = False
    End Sub

    ''' <summary>Clears the titles and the results.</summary>
    Public Sub Limpar_Propriedades()
        _Contas = New List(Of IFinanceiro_Contas)
        Valor_Total_Titulos = 0
        Valor_Total_Descontos = 0
        Prazo_Medio = 0
        Calculado = False
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Works the discount of the titles out (again when Forcar, or when not yet calculated).</summary>
    Public Sub Recalcular(Optional Forcar As Boolean = False)
        If Calculado AndAlso Not Forcar Then Exit Sub
        Dim Troca = If(Data_Troca, Date.Today).Date
        Dim Total, Descontos, Dias_Ponderados As Decimal
        For Each Conta In _Contas
            Dim Dias = If(Conta.Data_Vencimento.HasValue, Math.Max(CInt((Conta.Data_Vencimento.Value.Date - Troca).TotalDays), 0), 0)
            Total += Conta.Valor_Total
            Dias_Ponderados += Conta.Valor_Total * Dias
            Descontos += Math.Round(Conta.Valor_Total * Taxa_Juros_Mensal / 100D * Dias / 30D, 2, MidpointRounding.AwayFromZero) + Tarifa_Por_Titulo
        Next
        Valor_Total_Titulos = Total
        Valor_Total_Descontos = Descontos
        Prazo_Medio = If(Total = 0, 0D, Math.Round(Dias_Ponderados / Total, 1))
        Calculado = True
        Envia_Propriedade_Alterada("")
    End Sub

End Class
