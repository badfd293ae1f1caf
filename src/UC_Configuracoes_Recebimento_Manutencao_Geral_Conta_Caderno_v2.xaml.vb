Public Class UC_Configuracoes_Recebimento_Manutencao_Geral_Conta_Caderno_v2
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' InitializeComponent must run before anything else so the named XAML elements exist.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

End Class
