''' <summary>
''' User control whose constructor only builds its XAML-defined content.
''' </summary>
Public Class UC_Enviar_Email
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
