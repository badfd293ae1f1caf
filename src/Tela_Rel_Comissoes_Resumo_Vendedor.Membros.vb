Partial Public Class Tela_Rel_Comissoes_Resumo_Vendedor

    ''' <summary>The summary's branch, period and search, which prints the report.</summary>
    Public ReadOnly Property Controlador As New S9_Classes.Classe_Comissoes_Resumo_Vendedor_Relatorio

    Public Sub New()
        InitializeComponent()
        DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Runs before EXECUTAR_IMPRESSAO: the report the search opens takes the wait screen away and gives the focus back
    ''' to the print button.
    ''' </summary>
    Private Sub BtnImprimir_Click() Handles BtnImprimir.Click
        S9_Classes.Relatorio.Retorno_Foco = BtnImprimir
    End Sub

End Class
