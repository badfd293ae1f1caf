Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
''' <summary>
''' Interaction logic for UC_Documento_Manutencao_Geral_Altera_Data.xaml
''' </summary>
Partial Public Class UC_Documento_Manutencao_Geral_Altera_Data
    Inherits UserControl

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Hides this panel itself, the one Exibir_Tela showed over the host screen.
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
