' Edits the font settings saved per branch, machine and printer on a dockable screen. The
' controller is created lazily with one new row and becomes the DataContext on first load. The
' dirty checker then watches the screen's container, and its DirtyChanged event enables the save
' button only while something differs. Picking a printer loads the stored row for that branch,
' machine and printer, or starts a fresh one, with change tracking paused meanwhile. Saving stamps
' branch and machine, validates required fields, writes the row and restarts tracking.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes.Dialogo
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Utilitarios_Dados

Public Class Tela_Configuracao_Fontes : Inherits JaltaRioTela_Acoplavel


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Defaults to the font-configuration value and is passed to the help lookup when F1 is
    ''' pressed.
    ''' </summary>
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Configuracao_Fontes_PISTA
    Public Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
        Set(value As Tela_Origem_Logs)
            _Tela_Enum = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so DirtyChanged can drive Button_Gravar.IsEnabled; restarted after each
    ''' save and each printer switch.
    ''' </summary>
    Private WithEvents _DC As New S9_DirtyChecker.DirtyChecker

    Dim _Controlador_Fontes As Classe_Configuracoes_Fontes
    Public ReadOnly Property Controlador_Fontes As Classe_Configuracoes_Fontes
        Get

            ' Nova_Linha runs here so Linha is never Nothing when bindings or the save handler
            ' first read it.
            If _Controlador_Fontes Is Nothing Then
                _Controlador_Fontes = New S9_Classes.Classe_Configuracoes_Fontes
                _Controlador_Fontes.Nova_Linha()
            End If

            Return _Controlador_Fontes

        End Get
    End Property

    Dim Carregado As Boolean

    Private Sub Tela_Configuracao_Fontes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' WPF can raise Loaded again when the control is re-attached to the visual tree, so
        ' DataContext and tracking are set up only once.
        If Carregado Then Exit Sub

        Carregado = True

        Me.DataContext = Controlador_Fontes

        ' The container is assigned before Start so tracking covers every bound control inside
        ' Tela_em_Si.
        _DC.Container = Tela_em_Si

        _DC.Start()

        ComboBox_Impressoras.Focus()

    End Sub

    Private Sub Tela_Configuracao_Fontes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are treated as handled by default, and Case Else clears the flag so unmapped keys
        ' keep bubbling.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Key.F2

                ' F2 saves only while the button is enabled, which is only when the dirty checker
                ' reports changes.
                If Button_Gravar.IsEnabled Then Button_Gravar.Gravar(False)

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao

        ' Branch and machine come from the current environment just before validation, overriding
        ' whatever the row held.
        Controlador_Fontes.Linha.Ordem_Filial = Filial_Atual.Instancia.Ordem
        Controlador_Fontes.Linha.Computador = Maquina.Nome_Maquina

        Dim Controle_alterar As Object

        Try

            Controlador_Fontes.Valida_Campos_Obrigatorios()

            Controlador_Fontes.Gravar_Linha()

            Button_Gravar.Mostrar_Gravado()

            ' Restarting tracking makes the saved values the new reference, so the save button
            ' turns off.
            _DC.Start()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            ' Falls back to the save button when the reported field name matches no case below.
            Controle_alterar = Button_Gravar

            ' These strings must match the Nome_Campo values raised by validation exactly, accents
            ' and spaces included, or the error lands on the save button.
            Select Case ex.Nome_Campo

                Case "Modelo"
                    ComboBox_Impressoras.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Impressoras

                Case "Tipo"
                    ComboBox_Tipo.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Tipo


                Case "Fonte"
                    ComboBox_Todos.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Todos

                Case "Fonte_Tamanho"
                    TextBox_Tamanho_Todos.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Todos

                Case "Normal"
                    ComboBox_Normal.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Normal

                Case "Normal_Tamanho"
                    TextBox_Tamanho_Normal.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Normal

                Case "Negrito"
                    ComboBox_Negrito.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Negrito

                Case "Negrito_Tamanho"
                    TextBox_Tamanho_Negrito.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Negrito

                Case "Condensada"
                    ComboBox_Condensada.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Condensada

                Case "Condensada_Tamanho"
                    TextBox_Tamanho_Condensada.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Condensada

                Case "Título 1"
                    ComboBox_Titulo1.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Titulo1

                Case "Titulo1_Tamanho"
                    TextBox_Tamanho_Titulo1.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Titulo1

                Case "Título 2"
                    ComboBox_Titulo2.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Titulo2

                Case "Titulo2_Tamanho"
                    TextBox_Tamanho_Titulo2.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Titulo2

                Case "Extra 1"
                    ComboBox_Extra1.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Extra1

                Case "Extra1_Tamanho"
                    TextBox_Tamanho_Extra1.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Extra1

                Case "Extra 2"
                    ComboBox_Extra2.Mensagem_Erro = ex.Message
                    Controle_alterar = ComboBox_Extra2

                Case "Extra2_Tamanho"
                    TextBox_Tamanho_Extra2.Mensagem_Erro = ex.Message
                    Controle_alterar = TextBox_Tamanho_Extra2

            End Select

            ' The control chosen above is handed to the dialog as a UIElement so the user is sent
            ' to the offending field.
            Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, CType(Controle_alterar, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure also flags the error so the save button can react, and points the
            ' dialog at the save button.
            e.Ocorreu_Erro = True

            Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Button_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DC.DirtyChanged

        Button_Gravar.IsEnabled = e.Dirty

    End Sub

    Dim Dummy_Alterar_Impressora As Boolean
    ''' <summary>
    ''' The flag blocks re-entry, since replacing Linha below can refresh the bound combo box and
    ''' raise SelectionChanged again.
    ''' </summary>
    Private Sub ComboBox_Impressoras_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Impressoras.SelectionChanged

        If Dummy_Alterar_Impressora Then Exit Sub
        Dummy_Alterar_Impressora = True
        ' Paused so that loading another row is not counted as a user edit.
        _DC.Pausado = True

        ' The printer held by the row when the event fires becomes the lookup key and is kept if a
        ' new row must be created.
        Dim Old_Impressora = Me.Controlador_Fontes.Linha.Impressora

        Dim Filial As Integer = Filial_Atual.Instancia.Ordem
        ' Searches for a row with the same branch, machine and printer. If none exists, a blank
        ' row is started carrying only that printer, so saving it creates a new record.
        If Not Me.Controlador_Fontes.Acha1(Function(F As S9_Classe_Dados.Configuracoes_Fontes_Impressao) F.Ordem_Filial = Filial And F.Computador = Maquina.Nome_Maquina And F.Impressora = Old_Impressora, Nothing, True) Then
            Me.Controlador_Fontes.Nova_Linha()
            Me.Controlador_Fontes.Linha.Impressora = Old_Impressora
        End If

        _DC.Start()
        Dummy_Alterar_Impressora = False

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Closing is cancelled when unsaved changes exist and the user declines to discard them.
        e.Cancelar = Not _DC.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

    End Sub
End Class
