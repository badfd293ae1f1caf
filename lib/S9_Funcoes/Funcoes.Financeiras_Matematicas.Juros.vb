Partial Public Module Funcoes

    Partial Public Class Financeiras_Matematicas

        ''' <summary>
        ''' The discount, interest and fine of an account of Valor due on Data_Vencimento and settled on
        ''' Data_Pagamento, into Valor_Desconto, Valor_Juros and Valor_Multa (rounded to cents).
        ''' Late by more than Carencia days (the branch's grace period): the fine is Perc_Multa % of the value once
        ''' and the interest Perc_Juros % of the value per day late, counted from the due date; within the grace
        ''' period both are zero. Settled at least Dias_Desconto days before the due date (0: up to the due date):
        ''' the discount is Perc_Desconto % of the value, else zero. A value whose Calcula_ flag is off is left as
        ''' it came; with no due or settlement date the calculated values are zero.
        ''' </summary>
        Public Shared Sub Calcular_Valores_Juros_Multa_Desconto_Novo(Valor As Decimal, Data_Vencimento As Date?, Data_Pagamento As Date?,
                                                                     ByRef Valor_Desconto As Decimal, ByRef Valor_Juros As Decimal, ByRef Valor_Multa As Decimal,
                                                                     Carencia As Integer, Perc_Multa As Decimal, Perc_Juros As Decimal,
                                                                     Perc_Desconto As Decimal, Dias_Desconto As Integer,
                                                                     Calcula_Desconto As Boolean, Calcula_Juros As Boolean, Calcula_Multa As Boolean)
            Dim Dias_Atraso As Integer = 0
            If Data_Vencimento.HasValue AndAlso Data_Pagamento.HasValue Then
                Dias_Atraso = CInt((Data_Pagamento.Value.Date - Data_Vencimento.Value.Date).TotalDays)
            End If
            Dim Datas As Boolean = Data_Vencimento.HasValue AndAlso Data_Pagamento.HasValue
            Dim Atrasada As Boolean = Datas AndAlso Dias_Atraso > 0 AndAlso Dias_Atraso > Carencia

            If Calcula_Juros Then
                Valor_Juros = If(Atrasada, Math.Round(Valor * Perc_Juros / 100D * Dias_Atraso, 2, MidpointRounding.AwayFromZero), 0D)
            End If
            If Calcula_Multa Then
                Valor_Multa = If(Atrasada, Math.Round(Valor * Perc_Multa / 100D, 2, MidpointRounding.AwayFromZero), 0D)
            End If
            If Calcula_Desconto Then
                Dim Antecipada As Boolean = Datas AndAlso -Dias_Atraso >= Math.Max(Dias_Desconto, 0)
                Valor_Desconto = If(Antecipada, Math.Round(Valor * Perc_Desconto / 100D, 2, MidpointRounding.AwayFromZero), 0D)
            End If
        End Sub

    End Class

End Module
