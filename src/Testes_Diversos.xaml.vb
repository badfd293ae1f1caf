''' <summary>
''' Lógica interna para Testes_Diversos.xaml
''' </summary>
Partial Public Class Testes_Diversos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Dim i As Integer = 0

    Public Sub New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

    End Sub

End Class
