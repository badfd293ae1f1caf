''' <summary>
''' Cheques sub-panel. It holds only the fields declared in its XAML.
''' </summary>
Public Class UC_Financeiro_Configuracao_Desconto_Faturas_Cheques_Cheques

    Public Sub New()

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

    End Sub

End Class
