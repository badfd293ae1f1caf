' WPF user control with no code of its own beyond loading its XAML layout.
Imports System.Windows.Controls

Partial Public Class UC_Saidas_Configuracoes_Importacao_OS
    Inherits UserControl

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
