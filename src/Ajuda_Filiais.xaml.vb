' Code-behind for a help window; the constructor only loads its XAML.
Imports System.Windows


Public Class Ajuda_Filiais

    Public Sub New()
        InitializeComponent()

    End Sub
End Class
