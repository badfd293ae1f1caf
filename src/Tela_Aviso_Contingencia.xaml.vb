Imports System.Windows.Controls

''' <summary>
''' Lógica interna para Tela_Aviso_Contingencia.xaml
''' </summary>
Partial Public Class ContingencyWarningScreen
    Inherits UserControl

#Region "Contrutores"
    ''' <summary>
    ''' The notice of the issuing modes not normal (Texto), closed by OK.
    ''' </summary>
    Public Sub New(Texto As String)
        ' Esta chamada é exigida pelo Designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada inicializar-Componente().
        Texto_Aviso.Text = Texto

    End Sub
#End Region

    Private Sub B_Ok_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Ok.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

End Class
