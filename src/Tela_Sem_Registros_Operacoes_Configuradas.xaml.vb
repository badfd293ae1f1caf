Public Class Tela_Sem_Registros_Operacoes_Configuradas
    ''' <summary>
    ''' Empty control; only the designer-generated initialization runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
