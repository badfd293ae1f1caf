' Saves a cancellation record through the controller of the enclosing Tela_Cancelar_NFe screen. A
' click first requires that the controller's row already has an event protocol. Gravar_Dados then
' saves the row on a background thread. Errors from the check and from the save each end in a
' dialog shown over the parent screen.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual



Partial Public Class UC_Cancelar_NFe_Tipo_Cancelamento


    Public Sub New()

        ' Essa chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada de InitializeComponent().

    End Sub


    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional ByVal Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        ' When no focus target is given, the callback moves focus to the next element inside this
        ' control so keyboard focus is not lost.
        Call Dialogo.Exibir(Tela_Cancelamento.Tela_Raiz, Tela_Cancelamento.Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, Nothing, Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco, Dialogo_Erro:=Dialogo_Erro, callback:=Sub()
                                                                                                                                                                                                                                                        If Retorno_Foco Is Nothing Then Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))

                                                                                                                                                                                                                                                    End Sub)

    End Sub

    Protected ReadOnly Property Tela_Cancelamento As Tela_Cancelar_NFe
        Get

            ' Only a found screen is cached; while the lookup yields Nothing, it is repeated on
            ' each access.
            If _cachedScreen Is Nothing Then _cachedScreen = Localiza_Visual_Parent(Of Tela_Cancelar_NFe)(Me, Nothing)

            Return _cachedScreen

        End Get
    End Property
    Private _cachedScreen As Tela_Cancelar_NFe

    Private Sub Botao_Gravar_Extemporaneo_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Gravar_Extemporaneo.Click

        Try

            ' In VB a string that is Nothing also equals "", so a missing protocol blocks the save
            ' too.
            If Tela_Cancelamento.Controlador.Linha.Protocolo_Evento = "" Then Throw New Exception("NFe ainda não foi cancelada.")

            ' Gravar_Dados is an Async Sub that returns at its first Await, so save errors are
            ' caught inside it, not here.
            Call Gravar_Dados()

        Catch ex As Exception

            Call Exibir_Dialogo("Atenção", ex.Message)

        End Try

    End Sub

    Async Sub Gravar_Dados()

        Await Task.Run(Sub()

                           Try

                               Call Tela_Cancelamento.Controlador.Gravar_Linha()

                           Catch ex As Exception

                               ' The failure happens on a pool thread, so the dialog is queued
                               ' onto this control's dispatcher to run on the UI thread.
                               Dispatcher.BeginInvoke(Sub() Exibir_Dialogo("Atenção", ex.Message))

                           End Try

                       End Sub)

    End Sub

End Class
