' Implements a WPF settings screen for products and services that edits a configuration controller
' set as its DataContext. The constructor takes the child pages out of Slider_Menu and starts a
' DirtyChecker on Tela_Em_Si. The checker enables B_Gravar only while there are unsaved edits.
' Saving first checks the currency rule, then calls Gravar on the controller, resets the dirty
' baseline and writes two logs. A field validation failure is sent to the matching control on the
' extras page. Leaving the screen asks before discarding edits, cancels them on the controller and
' asks the parent screen to remove this one.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports S9_Recursos
Imports System.Runtime.InteropServices.Marshal
Imports S9_Sync_Classes
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Log.[Enum]

Partial Public Class ProdServConfigScreen

#Region "Variáveis"
    ''' <summary>
    ''' Parent screen, used for logging and for removing this screen when the user leaves.
    ''' </summary>
    Private _Tela_Pai As Tela_ProdServ
    ''' <summary>
    ''' Declared WithEvents so that DirtyChanged can switch B_Gravar on and off.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Private _Controlador_Configuracao As Classe_ProdServ_Configuracoes
    Private _UC_Geral As ProdServGeneralSettingsControl
    Private _UC_Abas_Mostrar As ProductConfigTabs
    Private _UC_Campos_Mostrar As ProductServiceVisibleFieldsSettings
    Private _UC_Extras As ProductServiceExtraFieldsSettings
    ''' <summary>
    ''' Set in the validation catch and read later by the dialog callback, which uses whatever page
    ''' and control these fields hold when it runs.
    ''' </summary>
    Private _UC_Foco As UserControl
    Private _Objeto_Foco As Control
#End Region

#Region "Propriedades"
    Public Property Controlador_Configuracao As Classe_ProdServ_Configuracoes
        Get
            Return _Controlador_Configuracao
        End Get
        Set(value As Classe_ProdServ_Configuracoes)
            _Controlador_Configuracao = value
        End Set
    End Property

    Public ReadOnly Property UC_Geral As ProdServGeneralSettingsControl
        Get
            Return _UC_Geral
        End Get
    End Property
#End Region

#Region "Construtor"
    Public Sub New(Tela_Pai As Tela_ProdServ, ByVal Configuracao As Classe_ProdServ_Configuracoes)
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Controlador_Configuracao = Configuracao
        ' Points the XAML bindings at the controller, so edits go straight into it.
        Me.DataContext = _Controlador_Configuracao

        'Pegando linka do controle
        _UC_Geral = Slider_Menu.Retorna_UserControl(Of ProdServGeneralSettingsControl)()
        _UC_Geral.Tela_Pai = Me

        _UC_Abas_Mostrar = Slider_Menu.Retorna_UserControl(Of ProductConfigTabs)()
        _UC_Abas_Mostrar.Tela_Pai = Me

        _UC_Campos_Mostrar = Slider_Menu.Retorna_UserControl(Of ProductServiceVisibleFieldsSettings)()
        _UC_Extras = Slider_Menu.Retorna_UserControl(Of ProductServiceExtraFieldsSettings)()

        ' The checker watches everything inside Tela_Em_Si. Start is called again on the first
        ' Loaded and after each successful save, each time taking the current values as the clean
        ' baseline.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()

        'Log
        Tela_Pai.Grava_Log("Abriu a tela de configurações", Funcoes_Util_Dados.Tipo_Log.Consulta)
    End Sub
#End Region

#Region "Métodos / Funções"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Sai da tela caso nenhuma alteração tenha sido feita
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Discards the controller's edits before the screen is removed.
        Controlador_Configuracao.Cancela_Alteracoes()
        _Tela_Pai.Remove_Tela_Configurar()
    End Sub
#End Region

#Region "Eventos"
    Private Sub Tela_ProdServ_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 saves only while the button is enabled, which means only while there are unsaved
            ' changes. Moving focus to the button first makes a field bound on lost focus push its
            ' value before the save.
            If B_Gravar.IsEnabled Then
                B_Gravar.Focus()
                B_Gravar.Gravar(False)
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            ' Escape goes through the same confirmation as the back button.
            B_Voltar_Click()
        End If
    End Sub

#End Region

#Region "Gravar"
    Private Sub Tela_ProdServ_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' This static local keeps its value across Loaded events. Focus moves on every load, but
        ' the checker restarts only on the first one.
        Static LoadedOnce As Boolean

        ' Vai para o primeiro elemento TAB ao focar na tela
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        If LoadedOnce Then Return
        LoadedOnce = True

        _DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Aqui valida a gravação

        Dim _Mensagem As String
        Dim _Dialogo As Dialogo

        ' For example, with OCULTAR_MOEDA True and Valor_Chave 0, a warning is placed on the Moeda
        ' field, the dialog targets that field, and the error flag stops the save before Gravar is
        ' called.
        If Controlador_Configuracao.OCULTAR_MOEDA And
            Controlador_Configuracao.Detalhe_Moeda.Valor_Chave = 0 Then

            _Mensagem = "Para ocultar o campo 'Moeda', é necessário que uma moeda padrão seja informada."
            _UC_Geral.Moeda.Mensagem_Atencao = _Mensagem

            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                "Atenção",
                _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, _UC_Geral.Moeda, False, "", True, False)

            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            _Controlador_Configuracao.Gravar()

            ' Resets the baseline so the saved values count as clean, which disables B_Gravar
            ' again.
            _DChecker.Start()

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Atenção",
                           "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.",
                           {"OK"}, Nothing,
                           False, "OK",
                           Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Voltar, Nothing, "",
                           TextAlignment.Center, False, True, False)

            _Tela_Pai.Grava_Log("Alterou configurações", Funcoes_Util_Dados.Tipo_Log.Alterou)


            'Passamos a mensagem que irá aparecer no Log (TXT)
            Dim _Mensagem_Log As String = "Alterou a configuração "
            ' Writes a text log entry in addition to the Grava_Log record above.
            S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.Cadastros,
                                                            Telas.Produto_Servico,
                                                            Acao_INTERMEDIARIO.Alterar, _Mensagem_Log)

        Catch Ex As Excecoes.Validacao.Campo_Incorreto
            ' Nome_Campo chooses the control on the extras page to mark. "Pesquisas" is shown as
            ' an attention message on Pesquisa1 instead of an error message.
            Dim _Mensagem_Erro As String = Ex.Message

            e.Ocorreu_Erro = True
            ' Removes earlier messages before the new one is set, so only the current failure is
            ' marked.
            Funcoes.Limpa_Mensagens_Erro(Me)

            If Ex.Nome_Campo = "Extra1" Then
                _UC_Foco = _UC_Extras
                _Objeto_Foco = _UC_Extras.Nome_Campo_Extra1
                _UC_Extras.Nome_Campo_Extra1.Mensagem_Erro = Ex.Message
            End If

            If Ex.Nome_Campo = "Extra2" Then
                _UC_Foco = _UC_Extras
                _Objeto_Foco = _UC_Extras.Nome_Campo_Extra2
                _UC_Extras.Nome_Campo_Extra2.Mensagem_Erro = Ex.Message
            End If

            If Ex.Nome_Campo = "Extra3" Then
                _UC_Foco = _UC_Extras
                _Objeto_Foco = _UC_Extras.Nome_Campo_Extra3
                _UC_Extras.Nome_Campo_Extra3.Mensagem_Erro = Ex.Message
            End If

            If Ex.Nome_Campo = "Pesquisas" Then
                _UC_Foco = _UC_Extras
                _Objeto_Foco = _UC_Extras.Pesquisa1
                _UC_Extras.Pesquisa1.Mensagem_Atencao = _Mensagem_Erro
            End If

            ' When the dialog closes, the callback selects _UC_Foco and _Objeto_Foco. If
            ' Nome_Campo matched none of the names above, those fields keep their earlier values.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                "Atenção",
                _Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, Nothing, Sub() Slider_Menu.Seleciona_UserControl(_UC_Foco, _Objeto_Foco), "",
                TextAlignment.Center, False, True, False)
        Catch Ex As Exception
            ' Any other failure clears the messages, flags the error and shows the message with no
            ' control to focus.
            Funcoes.Limpa_Mensagens_Erro(Me)
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                "Erro",
                Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, Nothing, Nothing, "",
                TextAlignment.Center, False, True, False)
        End Try
    End Sub
#End Region

End Class


''' <summary>
''' Empty public class with no members in this file.
''' </summary>
Public Class Ajuda_Calculo_Sebrae

End Class

Public Class Ajuda_ProdServ_Adicionais_Cod_Barras

End Class

Public Class Ajuda_ProdServ_Similares

End Class

Public Class Ajuda_Venda_Impostos

End Class

Public Class Ajuda_Alterar_Dados_ProdServ

End Class

Public Class Ajuda_Copiar_Cadastro_ProdServ

End Class

Public Class Ajuda_Alterar_Codigo_ProdServ

End Class
