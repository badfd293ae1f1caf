''' <summary>
''' Interaction logic for UC_Parametros_Impressora_Geral.xaml
''' </summary>
Partial Public Class UC_Parametros_Impressora_Geral

    ''' <summary>
    ''' Only loads the XAML layout; this class has no other logic.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
