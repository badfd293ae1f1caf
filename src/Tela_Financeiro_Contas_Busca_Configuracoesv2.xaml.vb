' A WPF settings screen that edits search-filter settings held in a controller object, which is
' also its DataContext. A dirty checker watches the screen container, and its DirtyChanged event
' enables the save button only while it reports changes. Saving runs through the save button's
' validation event: it calls the controller, writes a log entry, and maps validation exceptions
' onto warnings on three combo boxes. Cancelling, by button or Escape, asks the dirty checker to
' confirm, then cancels the controller's changes and raises Fechou_Tela with whether any save
' succeeded.
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Partial Public Class ReceivableAccountSearchSettingsScreen
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Declared WithEvents so that _DChecker_DirtyChanged receives its events. Its Container is set
    ''' in the constructor, before Start is called in Loaded.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Public Controlador As Classe_Financeiro_Contas_Filtros_Configuracoes_v2
    Dim _idealSoftTextBox As JaltaRioControls.JaltaRioTextBox

    ''' <summary>
    ''' Only set to True, on a successful save, and never reset. Fechou_Tela therefore reports True
    ''' after any earlier save, even if later edits were cancelled.
    ''' </summary>
    Private _Gravou_Alteracao As Boolean


#Region "Controles"

    ''' <summary>
    ''' Used only as a label in the log entry written after a successful save.
    ''' </summary>
    Private _Titulo_Tela As String = ""

    Public Event Fechou_Tela(ByVal Gravou_Alteracao As Boolean)

    Private _Exibe_Tipo_Conta As Boolean = True

    Public Property Exibe_Tipo_Conta As Boolean
        Get
            Return _Exibe_Tipo_Conta
        End Get
        Set(value As Boolean)
            ' PropertyChanged is raised on every set, even when the value does not change.
            _Exibe_Tipo_Conta = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Exibe_Tipo_Conta"))
        End Set
    End Property


#End Region ' Controles
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#Region " Funções e Rotinas "


    Public Sub New(ByVal Classe_Financeiro_Contas_Filtros_Configuracoes As Classe_Financeiro_Contas_Filtros_Configuracoes_v2, Optional ByVal Titulo_Tela As String = "")

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        Controlador = Classe_Financeiro_Contas_Filtros_Configuracoes

        ' Bindings on this screen read and write the controller's properties, such as Campo1 to
        ' Campo3.
        Me.DataContext = Controlador

        ' Adicione qualquer inicialização depois de InitializeComponent().
        _Titulo_Tela = Titulo_Tela
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Tela_Em_Si_Contas_Rec_Busca_Config

    End Sub

    Private Sub Tela_Contas_Receber_Busca_Configuracoes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. Loaded can fire again when
        ' the element is re-added to the visual tree, so this guard makes Start and the initial
        ' focus run once.
        Static Ja_Carregou As Boolean
        If Ja_Carregou Then
            Return
        End If
        Ja_Carregou = True

        _DChecker.Start()
        Opcoes_Gerais_Campo1_Box.Focus()

    End Sub

    Private Sub B_Cancelar_Contas_Rec_Busca_Config_Click() Handles B_Cancelar_Contas_Rec_Busca_Config.Click
        ' Changes are cancelled and the screen reports closing only when this confirmation returns
        ' True.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Contas_Rec_Busca_Config, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then

            Controlador.Cancela_Alteracoes()

            RaiseEvent Fechou_Tela(_Gravou_Alteracao)
        End If

    End Sub

    Private Sub Tela_Contas_Receber_Busca_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Every key is marked handled up front, and Case Else undoes that so other keys keep their
        ' normal behaviour.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' IsEnabled mirrors the dirty state set in _DChecker_DirtyChanged, so F2 does
                ' nothing when there are no changes.
                If B_Gravar_Contas_Rec_Busca_Config.IsEnabled Then
                    B_Gravar_Contas_Rec_Busca_Config.Focus()
                    B_Gravar_Contas_Rec_Busca_Config.Gravar(False)
                End If

            Case Key.Escape
                If B_Cancelar_Contas_Rec_Busca_Config.IsEnabled Then
                    B_Cancelar_Contas_Rec_Busca_Config_Click()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub B_Gravar_Contas_Rec_Busca_Config_Valida_Gravacao(sender As System.Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Contas_Rec_Busca_Config.Valida_Gravacao
        ' Focus falls back to the save button when no field case below matches.
        Dim Controle As Control = B_Gravar_Contas_Rec_Busca_Config

        Try


            Controlador.Salvar_Configuracoes()

            Log.Escrever_Log_Busca_Financeiro(Modulo.Financeiro, _Titulo_Tela, Acao_INTERMEDIARIO.Configuracao, "Alterou configurações da tela de busca.")


            _Gravou_Alteracao = True

            ' Start is called again after a successful save, the same call Loaded makes on first
            ' display.
            _DChecker.Start()
        Catch ex As Campo_Obrigatorio_Branco
            ' Setting Ocorreu_Erro in every catch reports the failure back to the save button. A
            ' Nome_Campo with no matching case leaves no box warning and sends focus to the save
            ' button.
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Campos 1"
                    Controle = Opcoes_Gerais_Campo1_Box
                    Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ex.Message
                Case "Campos 2"
                    Controle = Opcoes_Gerais_Campo2_Box
                    Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ex.Message
                Case "Campos 3"
                    Controle = Opcoes_Gerais_Campo3_Box
                    Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ex.Message
            End Select
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca_Config, Tela_Em_Si_Contas_Rec_Busca_Config, "Atenção", ex.Message, tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, ctrl_foco:=Controle)
        Catch ex As Campo_Incorreto
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                ' The field name lists which boxes conflict. Each listed box gets the warning and
                ' the first one gets focus. For example, "Campos 2-3" marks boxes 2 and 3 and
                ' focuses box 2.
                Case ("Campos 1-2-3")
                    Controle = Opcoes_Gerais_Campo1_Box
                    Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ex.Message
                    Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ex.Message
                    Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ex.Message
                Case ("Campos 1-2")
                    Controle = Opcoes_Gerais_Campo1_Box
                    Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ex.Message
                    Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ex.Message
                Case ("Campos 1-3")
                    Controle = Opcoes_Gerais_Campo1_Box
                    Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ex.Message
                    Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ex.Message
                Case ("Campos 2-3")
                    Controle = Opcoes_Gerais_Campo2_Box
                    Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ex.Message
                    Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ex.Message

            End Select
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca_Config, Tela_Em_Si_Contas_Rec_Busca_Config, "Atenção", ex.Message, tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, ctrl_foco:=Controle)
        Catch ex As Exception
            ' Any other exception shows an "Erro" dialog instead of "Atenção", with no field
            ' warning.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca_Config, Tela_Em_Si_Contas_Rec_Busca_Config, "Erro", ex.Message, tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, ctrl_foco:=B_Gravar_Contas_Rec_Busca_Config)
        End Try
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        B_Gravar_Contas_Rec_Busca_Config.IsEnabled = e.Dirty

    End Sub

    Private Sub Opcoes_Gerais_Campo1_Box_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Opcoes_Gerais_Campo1_Box.SelectionChanged
        ' Pushes the new selection into the controller at once, so the comparisons below read the
        ' current value and not the previous one.
        Opcoes_Gerais_Campo1_Box.GetBindingExpression(JaltaRioControls.JaltaRioComboBox.SelectedValueProperty).UpdateSource()

        ' Warnings clear once values differ. With Campo1=A, Campo2=A and Campo3=B, both tests pass
        ' and all three warnings clear. With Campo1=A, Campo2=B and Campo3=B, only box 1 clears
        ' and boxes 2 and 3 keep their warnings.
        If Controlador.Campo1 <> Controlador.Campo2 Or Controlador.Campo1 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ""
        End If
        If Controlador.Campo2 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ""
            Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ""
        End If

    End Sub

    Private Sub Opcoes_Gerais_Campo2_Box_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Opcoes_Gerais_Campo2_Box.SelectionChanged
        ' Same clearing logic as the Campo1 handler; only the box whose binding is pushed differs.
        Opcoes_Gerais_Campo2_Box.GetBindingExpression(JaltaRioControls.JaltaRioComboBox.SelectedValueProperty).UpdateSource()
        If Controlador.Campo1 <> Controlador.Campo2 Or Controlador.Campo1 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ""
        End If
        If Controlador.Campo2 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ""
            Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Opcoes_Gerais_Campo3_Box_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Opcoes_Gerais_Campo3_Box.SelectionChanged
        ' Same clearing logic as the Campo1 handler, applied after pushing box 3's value.
        Opcoes_Gerais_Campo3_Box.GetBindingExpression(JaltaRioControls.JaltaRioComboBox.SelectedValueProperty).UpdateSource()
        If Controlador.Campo1 <> Controlador.Campo2 Or Controlador.Campo1 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo1_Box.Mensagem_Atencao = ""
        End If
        If Controlador.Campo2 <> Controlador.Campo3 Then
            Opcoes_Gerais_Campo2_Box.Mensagem_Atencao = ""
            Opcoes_Gerais_Campo3_Box.Mensagem_Atencao = ""
        End If
    End Sub
#End Region

End Class
