''' <summary>
''' A customer in the analysis of receivables: what it owes (or paid) by how late it is, in the ranges of days of the
''' report (Faixa_0: not late; Faixa_1 to Faixa_7: up to each limit; Faixa_8: beyond the last one), and the total.
''' </summary>
Public Class Linha_Analise_Contas_Receber

    Public Property Cliente As String
    Public Property Faixa_0 As Decimal
    Public Property Faixa_1 As Decimal
    Public Property Faixa_2 As Decimal
    Public Property Faixa_3 As Decimal
    Public Property Faixa_4 As Decimal
    Public Property Faixa_5 As Decimal
    Public Property Faixa_6 As Decimal
    Public Property Faixa_7 As Decimal
    Public Property Faixa_8 As Decimal
    Public Property Total As Decimal

    ''' <summary>Adds Valor to the range Faixa (0 to 8) and to the total.</summary>
    Public Sub Somar(Faixa As Integer, Valor As Decimal)
        Select Case Faixa
            Case 0 : Faixa_0 += Valor
            Case 1 : Faixa_1 += Valor
            Case 2 : Faixa_2 += Valor
            Case 3 : Faixa_3 += Valor
            Case 4 : Faixa_4 += Valor
            Case 5 : Faixa_5 += Valor
            Case 6 : Faixa_6 += Valor
            Case 7 : Faixa_7 += Valor
            Case Else : Faixa_8 += Valor
        End Select
        Total += Valor
    End Sub

End Class
