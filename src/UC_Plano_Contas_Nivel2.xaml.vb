''' <summary>
''' Row layout that adds the read-only group name beside code and name.
''' </summary>
Public Class UC_Plano_Contas_Nivel2
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        ' Esta chamada é exigida pelo concepção do Windows Form.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

End Class
