Imports System.Windows
Imports S9_Funcoes
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows.Media.Effects


Public Class Tela_Info_Entrega
    ''' <summary>
    ''' Construtor da Tela
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#Region " * Eventos"


#End Region


#Region " * Botões Gerais"

    ''' <summary>
    ''' This screen only displays earlier deliveries. Voltar just hides it through the animation
    ''' module and saves or refreshes nothing.
    ''' </summary>
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

#End Region


#Region "Tela Carregada"


#End Region


End Class
