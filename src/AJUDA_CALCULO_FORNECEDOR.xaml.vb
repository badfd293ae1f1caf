Imports System.Windows

Public Class Ajuda_Calculo_Fornecedor

    ''' <summary>
    ''' Popup has no content; the constructor only loads the XAML markup.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
