Imports System.Windows.Controls
Partial Public Class UC_Ajuda_Rel_Caixa_Futuro
    Inherits JaltaRioControls.JaltaRioPopup

    ''' <summary>
    ''' InitializeComponent must run first; it loads the XAML content.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

End Class
