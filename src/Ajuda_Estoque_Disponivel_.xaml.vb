' Code-behind for a help window; the constructor only loads its XAML.
Imports System.Windows
Imports System.Windows.Controls

Public Class Ajuda_Estoque_Disponivel

    Public Sub New()
        InitializeComponent()


    End Sub
End Class
