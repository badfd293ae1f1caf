''' <summary>
''' The service order of the maintenance screen (a registered order being followed up, closed,
''' reopened or delivered).
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Manutencao
    Inherits Classe_Saida_Tela_Ordem_Servico

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>The settings of the screen.</summary>
    Public Shadows ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao)
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
    End Function

End Class
