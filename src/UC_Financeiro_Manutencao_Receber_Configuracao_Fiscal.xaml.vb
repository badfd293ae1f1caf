' After the base constructor builds the receivables configuration with the controller, this
' collapses the receipt menu and the automatic interest option.
Imports S9_Classes
Imports System.Windows

Public Class UC_Financeiro_Manutencao_Receber_Configuracao_Fiscal
    Inherits UC_Financeiro_Manutencao_Receber_Configuracao

    Public Sub New(Controlador As Classe_Financeiro_Contas_Configuracoes_v2)
        MyBase.New(Controlador)

        Menu_Recibo.Visibility = Visibility.Collapsed
        UC_Geral.Stack_Calcula_Juros_Automatico.Visibility = Visibility.Collapsed

    End Sub

End Class
