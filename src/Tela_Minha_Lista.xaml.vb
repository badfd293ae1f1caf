Imports System.Windows.Markup.XamlReader
Imports System.ComponentModel

Partial Public Class MyListScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Inicialização Tela"
    ''' <summary>
    ''' Named XAML controls like B_Receber stay Nothing until InitializeComponent runs.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

End Class
