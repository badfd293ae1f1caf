''' <summary>
''' Row layout with read-only code, name and Receita/Despesa fields.
''' </summary>
Public Class UC_Plano_Contas_Nivel1
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        ' Esta chamada é exigida pelo concepção do Windows Form.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

End Class
