' Builds this screen's XAML-defined layout in its constructor and adds nothing else.
Imports JaltaRioControls
Public Class Tela_Expedicao_Lancamento_Series_Lotes
    Inherits JaltaRioTela_Acoplavel

#Region "Construtores"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
