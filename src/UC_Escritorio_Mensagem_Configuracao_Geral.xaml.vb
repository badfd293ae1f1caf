Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Escritorio_Mensagem_Configuracao_Geral
    Inherits UserControl

#Region "Objetos"

    ''' <summary>
    ''' Watches Grid_Raiz once Loaded assigns it; its DirtyChanged event enables or disables the
    ''' save button.
    ''' </summary>
    Dim WithEvents _DC As New S9_DirtyChecker.DirtyChecker

    Private _Controlador As Classe_Mensagens_Configuracoes
    ''' <summary>
    ''' Created on first access, so the parameterless constructor still gets a controller. A
    ''' controller passed to the other constructor is used instead.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Mensagens_Configuracoes
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Mensagens_Configuracoes
            End If
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(Controlador As Classe_Mensagens_Configuracoes)
        ' Runs InitializeComponent before the supplied controller is stored.
        Me.New()
        _Controlador = Controlador
    End Sub

#End Region

#Region "Teclado"

    Private Sub UC_Escritorio_Mensagem_Configuracao_Geral_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Encerra o evento aqui.
        e.Handled = True

        ' Analisa qual tecla o usuário pressionou
        Select Case e.Key

            ' The save button is enabled only while the dirty checker reports unsaved changes, so
            ' F2 saves nothing on an unchanged screen.
            Case Key.F2
                ' Grava somente se o botão estiver liberado, 
                ' poupando tempo de processamento.
                If Button_Gravar.IsEnabled = True Then
                    Button_Gravar.Gravar(False)
                End If

            Case Key.Escape
                ' Closes the same way as the back button: asks about unsaved changes, cancels them
                ' and closes through the header, which raises Fechou_Tela.
                Button_Voltar_Click(Button_Voltar, New RoutedEventArgs())

            Case Else
                ' Desmarca para que os outros controles recebam o evento
                e.Handled = False

        End Select

    End Sub

#End Region

    Public Event Fechou_Tela()

    Private Sub UC_Escritorio_Mensagem_Configuracao_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static makes this flag persist across calls on this instance. Loaded can fire again when
        ' the control is re-added to the tree, and running again would reload the photos and
        ' restart the checker, dropping tracked edits.
        Static Carregou As Boolean

        ' Marca que está carregando controles
        If Carregou = True Then Exit Sub
        Carregou = True

        ' Photos are loaded before the checker starts, so the loaded images become the baseline
        ' and do not count as edits.
        Carrega_Fotos()

        ' Exibe na tela o que foi carregado até o momento.
        Me.DataContext = Controlador

        ' Coloca o grid Raiz para servir de container para o verificador
        _DC.Container = Grid_Raiz

        ' Inicia o Dirty Checker
        _DC.Start()

        ' Coloca o foco
        Quantidade.Focus()

    End Sub

    Private Sub Carrega_Fotos()

        '------------------------------------------------------------------
        ' Busca os registros
        '------------------------------------------------------------------
        With Controlador.Controlador_Fotos
            .Pesquisar(Ambiente.Usuario_Atual.Instancia.Ordem, True)
        End With
        '------------------------------------------------------------------

        '------------------------------------------------------------------
        ' Carrega cada uma das cinco imagens
        '------------------------------------------------------------------
        Dim Obj_Fotos As S9_Classe_Dados.Funcionarios_Fotos
        Dim Objeto As Object
        ' Posicao 0 to 4 maps to the five image controls, and any other value is skipped. If two
        ' records share a position, the later one wins. A null or non-Base64 Imagem throws here
        ' and stops the load.
        For Each Obj_Fotos In Controlador.Controlador_Fotos.Lista

            ' With a byte array, ImageSourceConverter decodes the image bytes into an ImageSource.
            Dim Converter As New ImageSourceConverter
            Objeto = Converter.ConvertFrom(Convert.FromBase64String(Obj_Fotos.Imagem))

            With Obj_Fotos

                Select Case Obj_Fotos.Posicao

                    Case 0
                        Imagem_Principal.Imagem = Objeto

                    Case 1
                        Imagem_Alternativa1.Imagem = Objeto

                    Case 2
                        Imagem_Alternativa2.Imagem = Objeto

                    Case 3
                        Imagem_Alternativa3.Imagem = Objeto

                    Case 4
                        Imagem_Alternativa4.Imagem = Objeto

                End Select

            End With

        Next
        '------------------------------------------------------------------

    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Cancels the header's own close so the animated hide runs instead, with Fechou_Tela
        ' raised through the callback.
        e.Cancelar = True
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    ''' <summary>
    ''' The checker baseline is reset only after a successful save. On failure, Ocorreu_Erro is set,
    ''' the edits stay dirty and the save button stays enabled.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao

        ' Tenta gravar
        Try

            ' Tenta gravar
            Controlador.Gravar_Lista()


            ' Gravou, reinicia o dirty checker
            _DC.Start()

            ' Capturar o Erro
        Catch ex As Exception

            ' Marca para cancelar a gravação
            e.Ocorreu_Erro = True

            ' Exibe uma mensagem
            S9_Funcoes.Dialogo.Exibir(Grid_Raiz, _
                                      Conteudo_Em_Si, _
                                      "Atenção", _
                                      ex.Message, Nothing, Nothing, False, "", _
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Gravar, _
                                      Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub Button_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Voltar.Click

        '----------------------------------------------------------------------
        ' Verifica se ouve alterações e trata de acordo
        '----------------------------------------------------------------------
        If _DC.Confirma_Cancelar_Alteracoes(Button_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If
        '----------------------------------------------------------------------

        ' Cancela as alterações
        Controlador.Cancela_Alteracoes()

        ' Fecha a tela
        Cabecalho.Fechar()

    End Sub

#Region "Eventos"

    ''' <summary>
    ''' Save is enabled exactly while there are unsaved edits.
    ''' </summary>
    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DC.DirtyChanged
        ' Libera o botão gravar
        Button_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Ajuda_Fotos_Adicionais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fotos_Adicionais.MouseUp

        ' Keeps one popup per instance. A new one is created only when none exists or the previous
        ' one is closed, so repeated clicks do not stack popups.
        Static Fotos_Adicionais As UC_Escritorio_Mensagem_Configuracao_Geral_Fotos

        ' Se já estiver fechado, reabre
        If Fotos_Adicionais Is Nothing OrElse Fotos_Adicionais.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Fotos_Adicionais = New UC_Escritorio_Mensagem_Configuracao_Geral_Fotos
            Fotos_Adicionais.Mostrar(Me, B_Ajuda_Fotos_Adicionais, Nothing)

        End If

    End Sub

#End Region

End Class
