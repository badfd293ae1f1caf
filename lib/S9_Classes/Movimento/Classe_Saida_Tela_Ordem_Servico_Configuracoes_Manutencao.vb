''' <summary>
''' The settings of the service order maintenance screen (follow-up, closing and delivery of the
''' orders): those of the service order screens, as its panels set and read them.
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
    Inherits Classe_Saida_Tela_Ordem_Servico_Configuracoes

    Public Sub New()
        MyBase.New()
    End Sub

End Class
