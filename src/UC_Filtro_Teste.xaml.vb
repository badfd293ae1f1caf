Imports System.Windows.Controls

Public Class UC_Filtro_Teste

#Region " Construtor "

    ''' <summary>
    ''' InitializeComponent loads the XAML and assigns the named controls, so they are Nothing until
    ''' it has run.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

#End Region

End Class
