''' <summary>
''' Declares the general e-mail settings panel as a WPF UserControl.
''' </summary>
Public Class UC_Configuracoes_Email_Geral
    Inherits System.Windows.Controls.UserControl

End Class
