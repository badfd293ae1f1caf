' A barcode-reading panel for cheques: the user scans or types into TextBox_Leitura_Cheques, and
' Enter or the button asks the parent screen's Controlador to parse it. A failed read shows a
' warning dialog and returns focus to the box. A successful read, the back button and Escape all
' lead to B_Voltar_Click, which hides the panel and reports the close through Fechou_Tela.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes

Partial Public Class UC_Conas_Pagar_Geral_Ler_Cheques

#Region " Eventos - REGION "

    Event Fechou_Tela()

#End Region

#Region " Tela-Pai     REGION (PadleftRight_Notebook_Alterar_Cheques_Pagar)"
    ''' <summary>
    ''' Searches up the visual tree for the enclosing AccountEntryScreen on every access, so each
    ''' use depends on the panel already being placed inside that screen.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As AccountEntryScreen
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
        End Get
    End Property
#End Region

#Region " Procedimentos, funções e structure auxiliares - REGION "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Fechou_Tela is raised from the lambda handed to Ocultar_Tela rather than directly here,
        ' so listeners are told about the close through that call.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

#End Region

#Region " Click de codigo de barras - REGION "

    Private Sub TextBox_Leitura_Cheques_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Leitura_Cheques.KeyUp
        ' The text is pushed into its bound source before the click runs, so the controller reads
        ' what was just typed or scanned rather than an older value.
        If e.Key = Key.Enter And Button_Leitura_Cheques.IsEnabled Then
            'Update da cópia
            TextBox_Leitura_Cheques.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            'Clica no botão
            Button_Leitura_Cheques_Click()
        End If
    End Sub

    Private Sub Button_Leitura_Cheques_Click() Handles Button_Leitura_Cheques.Click
        ' A False result keeps the panel open. The message is stored on the box and shown in a
        ' modal dialog that puts focus back on the box to try again.
        If Tela_Pai.Controlador.Ler_Codigo_Barras_Cheque = False Then
            TextBox_Leitura_Cheques.Mensagem_Atencao = "O código de barras do cheque não foi lido corretamente."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", TextBox_Leitura_Cheques.Mensagem_Atencao, Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.Tamanho_3_1_Linhas, Foco_Apos_Fechar:=TextBox_Leitura_Cheques)
        Else
            B_Voltar_Click()
        End If
    End Sub
#End Region

#Region " Tela - Cabecalho e rodape - REGION (2/2) "

    Private Sub UC_Conas_Pagar_Geral_Ler_Cheques_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = False
        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                B_Voltar_Click()
        End Select
    End Sub

#End Region

#Region " Tela - Eventos Fundamentais - REGION (1/2) "

    Private Sub UC_Conas_Pagar_Geral_Ler_Cheques_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static _Ja_Foi_Carregada As Boolean = False
        ' Loaded can fire more than once. The static flag makes sure the initial focus is set only
        ' the first time.
        If _Ja_Foi_Carregada Then Exit Sub
        _Ja_Foi_Carregada = True

        TextBox_Leitura_Cheques.Focus()

    End Sub

#End Region

End Class
