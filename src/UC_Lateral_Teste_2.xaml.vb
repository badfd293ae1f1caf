Imports System.Windows.Controls

Public Class UC_Lateral_Teste_2

#Region " Construtor "

    ''' <summary>
    ''' Named elements such as Menu_Imprimir_Minha_Lista stay Nothing until InitializeComponent
    ''' returns.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

#End Region

End Class
