' A WPF screen for editing a print layout's label lines, bound to a controller passed in by the
' caller and tied to a parent layout screen. A DirtyChecker, created on first load, watches the
' screen and enables the save button only while there are unsaved edits. F2, F5 and Esc trigger
' the save, new and back buttons. Leaving the line number field loads the matching line for the
' parent's layout or starts a new one with that number. Saving stamps the parent's layout order on
' the line, then validates, writes and re-queries it, and on any exception shows a dialog.
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.ComponentModel
Imports S9_Funcoes.Animacoes
Imports S9_DirtyChecker
Imports S9_Funcoes.Mensagens
Imports S9_Sync_Classes
Imports S9_Recursos
Imports S9_Recursos.Forms
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input

Public Class PrintFontsScreen

    ''' <summary>
    ''' Parent screen that supplies the current layout order and the dialog hosts. It must be
    ''' assigned before any save, back or line lookup runs.
    ''' </summary>
    Public Tela_Pai As PrintLayoutScreen

    Private _Controlador As Classe_Layout_Impressao_Linhas_Etiqueta

    ''' <summary>
    ''' WithEvents lets DirtyChanged below drive the save button's enabled state.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Public Sub New(Controlador As Classe_Layout_Impressao_Linhas_Etiqueta)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = Controlador

        ' The XAML bindings read and write the controller directly, so field edits land in its
        ' current line.
        DataContext = Controlador

        ComboBox_Formato.SelectedIndex = 0
    End Sub

    Private Sub Tela_Texto_Fontes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and Case Else clears the flag so other keys keep
        ' routing. A shortcut whose button is disabled is still swallowed.
        e.Handled = True

        Select Case e.Key
            'Gravar (F2) 
            Case Key.F2
                If Not B_Gravar_Efetuado.IsEnabled Then Exit Sub

                B_Gravar_Efetuado.Gravar(False)

                'Novo Item (F5)
            Case Key.F5
                If Not B_Novo_Efetuado.IsEnabled Then Exit Sub

                B_Novo_Efetuado_Click(sender, e)

                'Voltar (esc)
            Case Key.Escape
                If Not B_Voltar_Efetuado.IsEnabled Then Exit Sub

                B_Voltar_Efetuado_Click(sender, e)

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Novo_Efetuado_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo_Efetuado.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' The checker is paused so the blanking done by Nova_Linha is not counted as a user edit.
        ' Start then takes the empty line as the clean baseline.
        _DChecker.Pausado = True

        _Controlador.Nova_Linha()

        Funcoes.Limpa_Mensagens_Erro(Me)

        _DChecker.Pausado = False
        _DChecker.Start()

        Numero_Linha.Focus()
    End Sub

    Private Sub B_Voltar_Efetuado_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar_Efetuado.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
        ' The controller is re-queried by the parent's layout order before the closing event is
        ' raised.
        _Controlador.Pesquisa_Campos(Tela_Pai.Controlador_Layout.Linha.Ordem)

        RaiseEvent Fechou_Tela()
    End Sub

    Public Event Fechou_Tela()

    Private Sub Tela_Texto_Fontes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Numero_Linha.Focus()

        ' The Static flag keeps the checker from being recreated if Loaded fires again. Focus is
        ' still set on every load.
        Static jah_executou As Boolean = False

        If jah_executou Then Exit Sub
        jah_executou = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Me
        _DChecker.Start()
    End Sub

    Private Sub B_Gravar_Efetuado_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Efetuado.Valida_Gravacao

        ' The save is treated as failed unless every step below completes, so any exception leaves
        ' the error flag set.
        e.Ocorreu_Erro = True

        Try
            ' The line is tied to the parent's layout before validation and writing.
            _Controlador.Linha.Ordem_Layout_Impressao = Tela_Pai.Controlador_Layout.Linha.Ordem

            _Controlador.Valida_Campos()

            _Controlador.Gravar_Linha()

            _Controlador.Pesquisa_Campos(Tela_Pai.Controlador_Layout.Linha.Ordem)

            ' Restarting makes the saved state the new clean baseline, which disables save again.
            _DChecker.Start()

            e.Ocorreu_Erro = False

            B_Gravar_Efetuado.Mostrar_Gravado()

            B_Novo_Efetuado.Focus()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' The save button receives focus for blank fields other than Linha and Tamanho.
            Dim Controle_Apresentar_Erro As Object = B_Gravar_Efetuado

            Select Case ex.Nome_Campo
                Case "Linha"
                    Controle_Apresentar_Erro = Numero_Linha
                    Numero_Linha.Mensagem_Erro = ex.Message
                Case "Tamanho"
                    Controle_Apresentar_Erro = ComboBox_Formato
                    ComboBox_Formato.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle_Apresentar_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar_Efetuado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub

    Private Sub Numero_Linha_LostFocus(sender As Object, e As RoutedEventArgs) Handles Numero_Linha.LostFocus
        ' A value of 0 means no line number was entered, so no lookup is made.
        If Numero_Linha.Valor = 0 Then Exit Sub

        Dim LayoutOrder = Tela_Pai.Controlador_Layout.Linha.Ordem
        Dim Line As Integer = Numero_Linha.Valor

        ' For example, with number 3 on layout order 7, a record with Ordem_Layout_Impressao 7 and
        ' Linha 3 is sought. If none is found, a new line with Linha = 3 is started.
        If Not _Controlador.Acha1(Function(F) F.Ordem_Layout_Impressao = LayoutOrder And F.Linha = Line, Nothing, True) Then
            _Controlador.Nova_Linha()
            _Controlador.Linha.Linha = Line
        Else
            ' A line was found, so its loaded values become the clean baseline.
            _DChecker.Start()
        End If
    End Sub
End Class
