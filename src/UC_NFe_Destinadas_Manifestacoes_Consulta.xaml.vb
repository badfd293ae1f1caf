' Code-behind that only loads the control's XAML-defined layout.
Imports System.Windows.Controls

Partial Public Class UC_NFe_Destinadas_Manifestacoes_Consulta
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
