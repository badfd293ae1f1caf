' WPF user control whose only code loads the layout declared in XAML.
Imports System.Windows.Controls

Partial Public Class UC_Saidas_Configuracoes_Importacao_Produtos
    Inherits UserControl

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
