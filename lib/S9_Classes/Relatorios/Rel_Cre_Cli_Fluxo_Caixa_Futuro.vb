''' <summary>
''' Layout of the future cash flow: one line per day (to receive, to pay, approximate sales when there are, balance),
''' or, Analitico, each account under its day with the balance after it.
''' </summary>
Public Class Rel_Cre_Cli_Fluxo_Caixa_Futuro
    Inherits Modelo_Relatorio

    Public Sub New(Optional Analitico As Boolean = False, Optional Com_Vendas As Boolean = False)
        MyBase.New("Fluxo de Caixa Futuro" & If(Analitico, " - Analítico", " - Sintético"))
        If Analitico Then
            Campo_Grupo = "Dia"
            Titulo_Grupo = "Dia: "
            Coluna("Tipo", "Tipo").Coluna("Cli_For", "Cliente / Fornecedor").Coluna("Descricao", "Descrição")
        Else
            Coluna("Dia", "Data")
        End If
        Coluna("Receber", "A Receber", "N2", True).Coluna("Pagar", "A Pagar", "N2", True)
        If Com_Vendas Then Coluna("Vendas", "Vendas Aprox.", "N2", True)
        Coluna("Saldo", "Saldo", "N2")
    End Sub

End Class
