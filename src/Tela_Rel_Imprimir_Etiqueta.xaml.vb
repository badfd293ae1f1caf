' Drives a dockable screen that prints label reports through a lazily created controller, which is
' also the data context for its bindings. The print button or F2 checks that a layout is chosen,
' shows a circular wait and asks the controller to print. The wait is kept in a shared field so
' the controller's completion and error events can hide it later. Validation and synchronous
' failures show a dialog whose callback hides the wait instead. F1 and a help icon open help, and
' Escape closes the screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Imprimir_Etiqueta
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " INICIALIZAÇÕES "

#Region " FERRAMENTA AUTOMÁTICA "

    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Rel_etiqueta_selecionar

#End Region

    Private WithEvents _Controlador As Classe_Layout_Impressao_Relatorio_Etiqueta_Mala
    ''' <summary>
    ''' Created on first read, so the constructor's DataContext and the event handlers all see the
    ''' same instance; WithEvents on the backing field wires its events when it is assigned.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Layout_Impressao_Relatorio_Etiqueta_Mala
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Layout_Impressao_Relatorio_Etiqueta_Mala
            Return _Controlador
        End Get
    End Property


    Sub New()
        ' Essa chamada é necessária ao Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().
        DataContext = Controlador
    End Sub

#End Region

#Region " BOTÕES TELAS "

    Private Sub Tela_Relatorio_Imprimir_Etiqueta_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only for unlisted keys, so other keys keep their
        ' normal routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1 : Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2 : btnImprimir_Click()
            Case Key.Escape : Botoes_Controle_Tela.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub

#End Region

#Region " EVENTOS "

    Private Sub Tela_Relatorio_Imprimir_Etiqueta_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag across calls, so the default ordering and focus move run only on
        ' the first Loaded, even if the screen loads again.
        Static jaPassador As Boolean = False
        If jaPassador Then Exit Sub
        jaPassador = True

        ' Starts with the code of the Nenhum ordering value.
        Controlador.Campo_Ordenacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo_Relatorio_Impressao_Etiquetas_Ordem.Nenhum)

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#Region " FUNÇÕES "

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si)

        Dim Controle As Control = btnImprimir

        Try
            ' An order of 0 means no layout is selected; the throw lands in the first Catch, which
            ' marks the layout combo and gives it focus.
            If Controlador.Ordem_Layout_Selecionado = 0 Then
                Throw New Campo_Obrigatorio_Branco("Layout")
            End If

            ' The controller's completion and error, handled once below, hide this print's wait.
            _Espera_Impressao = Espera
            Controlador.Imprimir(Controlador.Ordem_Layout_Selecionado)

            Dim Acao As String = "Imprimiu relatório"
            Log.Escrever(Modulo.WPF, Telas.Rel_Etiqueta_Selecionar, Acao_INTERMEDIARIO.Conteudo_Relatorio_Impresso, Acao)
        Catch ex As Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Layout"
                    Controle = cbo_Layout_Etiquetas
                    cbo_Layout_Etiquetas.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, tamanho:=Tamanhos_Dialogo_Modal.Medio_Texto_Pequeno, controle:=Controle, callback:=Sub() Modulo_Animacoes.Ocultar_Tela(Espera))
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, tamanho:=Tamanhos_Dialogo_Modal.Medio_Texto_Pequeno, controle:=Controle, callback:=Sub() Modulo_Animacoes.Ocultar_Tela(Espera))
        End Try

    End Sub

    ''' <summary>The wait shown by the print running.</summary>
    Private _Espera_Impressao As Espera_Circular

    Private Sub _Controlador_Ocorreu_Erro(ex As Exception) Handles _Controlador.Ocorreu_Erro
        ' Copied to a local so the dialog's callback hides the wait of the print that failed, even
        ' if the field is replaced before the dialog closes.
        Dim Espera = _Espera_Impressao
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, tamanho:=Tamanhos_Dialogo_Modal.Medio_Texto_Pequeno, callback:=Sub() Modulo_Animacoes.Ocultar_Tela(Espera))
    End Sub

    Private Sub _Controlador_Concluiu_Impressao() Handles _Controlador.Concluiu_Impressao
        Modulo_Animacoes.Ocultar_Tela(_Espera_Impressao)
    End Sub

#End Region


    Private Sub B_Ajuda_Layout_EtiquetaMouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Layout_Etiqueta.MouseUp
        Static Ajuda As Ajuda_Rel_Impressao_Etiquetas
        ' A new popup is built only when none exists or the last one is hidden, so clicking while
        ' it shows opens no second copy.
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            Ajuda = New Ajuda_Rel_Impressao_Etiquetas
            Ajuda.Mostrar(Me, B_Ajuda_Layout_Etiqueta)
        End If
    End Sub

End Class
