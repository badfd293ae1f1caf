''' <summary>
''' Interaction logic for UC_Parametros_Impressora_Formas_Pagamento.xaml
''' </summary>
Partial Public Class UC_Parametros_Impressora_Formas_Pagamento

    ''' <summary>
    ''' Only loads the XAML; nothing in this class fills ListBox_Busca.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    
End Class
