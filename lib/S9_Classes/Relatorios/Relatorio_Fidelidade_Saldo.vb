''' <summary>
''' Layout of the loyalty points balance report (Tela_Rel_Saldo_Pontos): each customer's points balance, with the total
''' of the points and their value in reais (Valor_Credito).
''' </summary>
Public Class Relatorio_Fidelidade_Saldo
    Inherits Modelo_Relatorio

    Public Sub New()
        MyBase.New("Saldo de Pontos de Fidelidade")
        Coluna("Codigo", "Código").Coluna("Nome", "Cliente").Coluna("Quantidade_Disponivel", "Saldo de Pontos", "N3", True)
    End Sub

    Public ReadOnly Property Empresa As New Campo_Relatorio
    Public ReadOnly Property L_Filial As New Campo_Relatorio("Filial")
    Public ReadOnly Property Data_Inicial As New Campo_Relatorio("Saldo em", "dd/MM/yyyy")
    Public ReadOnly Property Data As New Campo_Relatorio("Emissão", "dd/MM/yyyy")
    Public ReadOnly Property Hora As New Campo_Relatorio("Hora", "HH:mm")
    ''' <summary>The value in reais of all the points listed.</summary>
    Public ReadOnly Property Valor_Credito As New Campo_Relatorio("Crédito (R$)", "N2")

End Class
