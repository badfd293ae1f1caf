Imports S9_Classe_Dados
''' <summary>
''' The accounts of level 1 of the plan of accounts (table Plano_Contas1): revenue or expense groups.
''' </summary>
Public Class Classe_Plano_Contas1
    Inherits Classe_Financeiro_Cadastro_Base(Of Plano_Contas1)

    ''' <summary>Writes the row; an account not marked as revenue (Rec_Desp "R") is an expense one ("D").</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso Linha.Rec_Desp <> "R" Then Linha.Rec_Desp = "D"
        MyBase.Gravar_Linha()
    End Sub

End Class
