' Edits a Classe_Cli_For_Configuracoes object that serves as the screen's DataContext, with each
' settings section supplied as a user control taken from Slider_Menu. A DirtyChecker watches
' Tela_Em_Si and keeps the save button enabled only while it reports changes. Saving calls Gravar
' on the configuration. A Campo_Incorreto error is routed by field name to an error message on the
' matching control, plus a dialog, focus and a menu page switch. A successful save is logged.
' Leaving through Voltar or Escape first asks the DirtyChecker to confirm, then calls
' Cancela_Alteracoes and has the parent screen remove this one.
#Region "Imports"
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Excecao
#End Region

Public Class Cli_For_Configuracoes

#Region "Atributos"

    ''' <summary>
    ''' Parent screen, used to close this screen through Remove_Tela_Configurar and to write the log
    ''' after a successful save.
    ''' </summary>
    Private _Tela_Pai As Tela_Cli_For

    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event drives the enabled state of
    ''' B_Gravar_Configuracao.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _UC_Geral As UC_Cli_For_Configuracoes_Geral

    Private _UC_Campos As UC_Cli_For_Configuracoes_Campos_Mostrar

    Private _UC_Obrigatorios As Cli_For_Configuracoes_Campos_Obrigatorios

    Private _UC_Faixa_Codigo As CliForConfiguracoesFaixaCodigo

    Private _UC_Saidas As UC_Cli_For_Configuracoes_Saidas

    ''' <summary>
    ''' The object the caller passes in; this screen binds it, saves it and cancels its changes, but
    ''' never replaces it.
    ''' </summary>
    Private _Configuracao As Classe_Cli_For_Configuracoes

#End Region 'Atributos

#Region "Propriedades"

    Public ReadOnly Property Configuracao As Classe_Cli_For_Configuracoes
        Get
            Return _Configuracao
        End Get
    End Property

#End Region 'Propriedades

#Region "Construtores"

    Public Sub New(Tela_Pai As Tela_Cli_For, Configuracao As Classe_Cli_For_Configuracoes)

        ' This call is required by the designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai

        _Configuracao = Configuracao

        ' Sections are looked up in Slider_Menu by type. They are kept only so that validation
        ' errors can reach their fields.
        _UC_Campos = Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Configuracoes_Campos_Mostrar)

        _UC_Obrigatorios = Slider_Menu.Retorna_UserControl(Of Cli_For_Configuracoes_Campos_Obrigatorios)

        _UC_Faixa_Codigo = Slider_Menu.Retorna_UserControl(Of CliForConfiguracoesFaixaCodigo)

        _UC_Geral = Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Configuracoes_Geral)
        ' Gives the general section a reference back to this screen.
        _UC_Geral.Tela_Pai = Me


        _UC_Saidas = Slider_Menu.Retorna_UserControl(Of UC_Cli_For_Configuracoes_Saidas)

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = _Configuracao

        ' The checker is started here, again on the first Loaded, and again after each successful
        ' save.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si

        _DChecker.Start()


    End Sub

#End Region 'Construtores

#Region "Eventos"

    ''' <summary>
    ''' Gravar may throw Campo_Incorreto or any other exception. Either way e.Ocorreu_Erro is set so
    ''' the button knows the save failed. Gravou stays False, so the logging step below is skipped.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao

        ' Focus target for the error dialog. It stays Nothing for unlisted field names and for
        ' generic exceptions.
        Dim Objeto_Foco As Object = Nothing

        Dim Gravou As Boolean = False

        Try

            _Configuracao.Gravar()

            Gravou = True

            ' Restarted after saving, so the checker again watches the screen with the saved
            ' values in place.
            _DChecker.Start()

            ' Shown only on success. Focus goes to the Voltar button when the dialog closes.
            Dialogo.Exibir(Tela_Raiz, _
                           Tela_Em_Si, _
                           "Atenção", _
                           "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", _
                           New String() {"OK"}, , , "OK", _
                           Tamanhos_Dialogo_Modal.Medio, , _
                           B_Voltar_Configuracao)
        Catch cie As Excecoes.Validacao.Campo_Incorreto

            e.Ocorreu_Erro = True

            ' Menu page to show once the error dialog closes. It stays 0 for the extra-name
            ' fields. For any code-range field it becomes 2: for example "Faixa Cliente" gives
            ' page 2, marks Cliente_De and Cliente_Ate, and focuses Cliente_Ate.
            Dim Indice_Menu As Integer = 0

            ' Matching is by exact string. A field name not listed here still produces the dialog,
            ' with no field marked, no focus target and page 0.
            Select Case cie.Nome_Campo
                Case "Campo Extra1"
                    Objeto_Foco = _UC_Geral.Nome_Campo_Extra1
                    _UC_Geral.Nome_Campo_Extra1.Mensagem_Erro = "Escolha um nome."

                Case "Campo Extra2"
                    Objeto_Foco = _UC_Geral.Nome_Campo_Extra2
                    _UC_Geral.Nome_Campo_Extra2.Mensagem_Erro = "Escolha um nome."

                Case "Campo Extra3"
                    Objeto_Foco = _UC_Geral.Nome_Campo_Extra3
                    _UC_Geral.Nome_Campo_Extra3.Mensagem_Erro = "Escolha um nome."

                Case "Faixa Cliente"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Cliente_Ate
                    ' Both ends of the range get the exception text. The casts require these
                    ' fields to be JaltaRioTextBox instances.
                    CType(_UC_Faixa_Codigo.Cliente_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Cliente_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message

                Case "Faixa Fornecedor"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Fornecedor_Ate
                    CType(_UC_Faixa_Codigo.Fornecedor_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Fornecedor_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message


                Case "Faixa Revendedor"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Revendedor_Ate
                    CType(_UC_Faixa_Codigo.Revendedor_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Revendedor_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message


                Case "Faixa Comissionado"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Comissionado_Ate
                    CType(_UC_Faixa_Codigo.Comissionado_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Comissionado_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message


                Case "Faixa Funcionario"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Funcionario_Ate
                    CType(_UC_Faixa_Codigo.Funcionario_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Funcionario_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message


                Case "Faixa Outros"
                    Indice_Menu = 2
                    Objeto_Foco = _UC_Faixa_Codigo.Outros_Ate
                    CType(_UC_Faixa_Codigo.Outros_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message
                    CType(_UC_Faixa_Codigo.Outros_Ate, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = cie.Message


            End Select

            ' Built with the constructor rather than Dialogo.Exibir so that a Dialogo_Concluido
            ' handler can be attached.
            Dim D As New Dialogo(Tela_Raiz, _
                                Tela_Em_Si, _
                                "Atenção", _
                                cie.Message, , , , , _
                                Tamanhos_Dialogo_Modal.Medio, , Objeto_Foco)

            AddHandler D.Dialogo_Concluido, _
                       Sub()
                           ' The lambda captures Indice_Menu, so the page chosen in the Select
                           ' Case is applied only after the user closes the dialog.
                           Slider_Menu.SelectedIndex = Indice_Menu
                       End Sub

        Catch ex As Exception

            ' Generic failures mark the error too, but they select no page and no focus target.
            e.Ocorreu_Erro = True

            Dim D As New Dialogo(Tela_Raiz, _
                                Tela_Em_Si, _
                                "Erro", _
                                ex.Message, , , , , _
                                Tamanhos_Dialogo_Modal.Medio, , Objeto_Foco)

        End Try

        ' This runs only when the save succeeded, and logging errors are ignored so they
        ' never show as a save error.
        If Not Gravou Then Exit Sub

        Try
            ' Writes two entries: one through the parent screen, naming its own parent's title,
            ' and one in the module log.
            _Tela_Pai.Grava_Log("Gravou configurações - " & _Tela_Pai.Tela_Pai.Titulo,
                                          Funcoes_Util_Dados.Tipo_Log.Sucesso)

            Dim Log As String = "Alterou a configuração "

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros, _
                                        S9_Classe_Dados.Util.Log.[Enum].Telas.Cli_For_Configuracoes, _
                                        S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Configuracao, _
                                        Log)
        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' F2 saves only while the button is enabled, meaning the checker reports changes. Escape takes
    ''' the same confirmation path as the Voltar button. Both keys are marked handled so they do not
    ''' travel further.
    ''' </summary>
    Private Sub Cli_For_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.F2 Then

            e.Handled = True

            If B_Gravar_Configuracao.IsEnabled Then

                B_Gravar_Configuracao.Gravar()

            End If

        ElseIf e.Key = Key.Escape Then

            e.Handled = True

            B_Voltar_Click()

        End If

    End Sub

    Private Sub Cli_For_Configuracoes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local lives per instance, so if Loaded fires again the checker is not
        ' restarted.
        Static _Loaded As Boolean

        If _Loaded Then Exit Sub
        _Loaded = True

        _DChecker.Start()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' The button is enabled exactly while the checker reports the screen as dirty.
        Me.B_Gravar_Configuracao.IsEnabled = e.Dirty

    End Sub

#End Region 'Eventos

#Region "Métodos"

    Private Sub B_Voltar_Click() Handles B_Voltar_Configuracao.Click

        ' Stops here when the confirmation returns False, leaving the screen and its edits
        ' untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Configuracao) Then Exit Sub

        _Configuracao.Cancela_Alteracoes()

       _Tela_Pai.Remove_Tela_Configurar()


    End Sub

#End Region 'Métodos

End Class
