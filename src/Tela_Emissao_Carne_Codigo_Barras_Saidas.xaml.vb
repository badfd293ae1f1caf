' Shows a screen that prints carnês for one saída, built from a controller created from Sequencia
' and Ordem_Filial and used as the DataContext. F2 and Escape trigger the Imprimir and Voltar
' buttons, but only while those buttons are enabled. Printing shows a waiting overlay and calls
' Controlador.Atualiza_Carnes. If that call throws, the overlay is hidden and the error message is
' shown. When the controller raises Pesquisa_Concluida, an empty list closes the overlay and the
' screen, and otherwise the overlay is hidden and the report is opened.
Imports S9_Funcoes
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Input


Public Class Tela_Emissao_Carne_Codigo_Barras_Saidas : Inherits UserControl

#Region "Propriedades"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Controlador_Pesquisa_Concluida is attached to
    ''' whatever instance is assigned here.
    ''' </summary>
    Public WithEvents Controlador As Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio

    ''' <summary>
    ''' One waiting overlay is created per screen and reused on every print.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region

#Region "Construtor"

    Public Sub New(ByVal Sequencia As Integer, ByVal Ordem_Filial As Integer)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Controlador = New Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio(Sequencia, Ordem_Filial)

        'Define o DataContext
        DataContext = Controlador
    End Sub

#End Region

#Region "Eventos"

    Private Sub Tela_Emissao_Carne_Codigo_Barras_Saidas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and Case Else clears the flag so that other keys
        ' keep routing to parent elements.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If B_Imprimir.IsEnabled Then
                    B_Imprimir_Click(sender, e)
                End If

            Case Key.Escape

                If B_Voltar.IsEnabled Then
                    B_Voltar_Click(sender, e)
                End If

            Case Else

                e.Handled = False
        End Select

    End Sub
    Private Sub Tela_Emissao_Carne_Codigo_Barras_Saidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Põe o foco em algum controle focável.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' The ancestor is found before the hide starts, so the hide callback can move focus into
        ' it afterwards.
        Dim Exibe_Tela As FrameworkElement = Arvore_Visual.Localiza_Visual_Parent(Of FrameworkElement)(Me)

        Ocultar_Tela(Me, 300, , , Sub() If Exibe_Tela IsNot Nothing Then Exibe_Tela.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)))


    End Sub
    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click


        B_Imprimir.Focus()

        Try

            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            Controlador.Atualiza_Carnes()

        Catch ex As Exception

            ' The overlay is hidden here only on failure; on success it stays visible until
            ' Pesquisa_Concluida hides it.
            Ocultar_Tela(Tela_Espera)

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)

        End Try


    End Sub
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' An empty list shows a warning, and the dialog's callback hides both the overlay and this
        ' screen.
        If Controlador.Lista.Count <= 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não existem carnês para essa saída.", , , , , , Nothing, B_Voltar, Sub()
                                                                                                                             Ocultar_Tela(Tela_Espera)
                                                                                                                             Ocultar_Tela(Me)
                                                                                                                         End Sub)
        Else
            Ocultar_Tela(Tela_Espera, , , , Sub()
                                                ' The focus target is set before Abrir_Relatorio
                                                ' runs, inside the callback that runs once the
                                                ' overlay is hidden.
                                                Relatorio.Retorno_Foco = B_Imprimir
                                                Controlador.Abrir_Relatorio()
                                            End Sub)
        End If


    End Sub

#End Region

End Class
