''' <summary>
''' The service order of the maintenance screen (a registered order being followed up, closed,
''' reopened or delivered).
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Manutencao
    Inherits Classe_Saida_Tela_Ordem_Servico

    Public Sub New()
        MyBase.New()
    End Sub

End Class
