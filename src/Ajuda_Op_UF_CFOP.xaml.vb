''' <summary>
''' Lógica interna para Ajuda_Op_UF_CFOP.xaml
''' </summary>
Partial Public Class Ajuda_Op_UF_CFOP

    ''' <summary>
    ''' Builds the elements declared in the XAML. Nothing else is set up.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
