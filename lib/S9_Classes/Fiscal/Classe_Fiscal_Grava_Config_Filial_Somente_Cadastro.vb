''' <summary>An installation that only registers (no fiscal printer).</summary>
Public Class Classe_Fiscal_Grava_Config_Filial_Somente_Cadastro
    Inherits Classe_Fiscal_Grava_Config_Filial_Base

    Protected Overrides Sub Preencher(Linha As S9_Classe_Dados.Parametros_Fiscal)
        Linha.Somente_Cadastro = True
    End Sub

End Class
