' WPF window that asks for a release code and binds its fields to a Classe_Geral controller
' through DataContext. Confirming with the OK button or F2 has the controller save the line,
' writes a remote-support log entry and closes the window. A validation exception names the field
' at fault, which gets the error text and is handed to the warning dialog. Escape, Alt+F4 or the
' "register later" button disables the window and closes it five seconds later.
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Threading
Imports S9_Classe_Dados.Shop9Controle
Imports JaltaRio_Classe_Dados

Partial Public Class Tela_Informar_Codigo_Liberacao
    Private WithEvents _Controlador As Classe_Geral
    Public Property Controlador As Classe_Geral
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Geral)
            _Controlador = value
        End Set
    End Property

    Public Sub New(Controlador_Externo As Classe_Geral)
        MyBase.New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        AllowsTransparency = True

        _Controlador = Controlador_Externo
        ' Set after InitializeComponent so the XAML bindings resolve against the controller passed
        ' in.
        DataContext = _Controlador
    End Sub

    Private Sub Tela_Informar_Codigo_Liberacao_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Codigo_Liberacao.Focus()
    End Sub

    Private Sub Tela_Informar_Codigo_Liberacao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only in the Case Else branch, so keys this window acts
        ' on stop routing here.
        e.Handled = True
        Dim AltPressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey, so Alt+F4
        ' arrives as Key.System with SystemKey F4 and is caught here instead of closing the window
        ' at once.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        Select Case Tecla
            Case Key.F4
                If AltPressionado Then
                    B_Registrar_Depois_Click()
                    Exit Sub
                End If
        End Select

        ' This check uses e.Key, so F2 and Escape match only when pressed without Alt.
        Select Case e.Key
            Case Key.F2
                B_Ok_Click()
            Case Key.Escape
                B_Registrar_Depois_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub


    Private Sub B_Ok_Click() Handles B_Ok.Click
        ' The control given to the dialog defaults to the OK button and is switched to the failing
        ' field below.
        Dim Control As Control = B_Ok
        Dim ErroMsg As String = ""

        Try
            Controlador.Gravar_Linha(True, Fiscal.Geral.Executando_Fiscal, Not Fiscal.Geral.Executando_Fiscal)

            Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Shop9,
                       Tela_Origem_Logs.Tela_Principal,
                       Funcoes_Util_Dados.Tipo_Log.SuporteRemoto,
                       Funcoes_Util_Dados.Nivel_Log.Informativo,
                       "Informando Código de Liberação para empresa " + Controlador.Linha.Nome_Empresa,
                       0,
                       0,
                       Controlador.Linha.Cod_Empresa,
                       Filial_Atual.Instancia.Ordem,
                       0,
                       False)

            Close()

        Catch ex As Tela_Informar_Codigo_Liberacao_Incorreta_Exception
            ErroMsg = ex.Message

            ' Matched against exact field labels; any other name leaves the OK button as the
            ' target.
            Select Case ex.Nome_Campo
                Case "Código de Liberação"
                    Control = Codigo_Liberacao
                    Codigo_Liberacao.Mensagem_Erro = ex.Message
                Case "Código de Liberação Fiscal"
                    Control = Codigo_Liberacao_Fiscal
                    Codigo_Liberacao_Fiscal.Mensagem_Erro = ex.Message
            End Select

        Catch ex As Exception
            ErroMsg = ex.Message
        Finally
            ' An empty message means the save succeeded. Close has already run, and no dialog is
            ' shown.
            If Not ErroMsg = "" Then
                Dialogo.Exibir(Tela_Raiz,
                               Tela_Em_Si,
                               "Atenção",
                               ErroMsg,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Pequeno,
                               Nothing,
                               Control,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)
            End If
        End Try
    End Sub

    Private Sub B_Registrar_Depois_Click() Handles B_Registrar_Depois.Click
        ' Disabling the window blocks further clicks and keys during the five-second wait.
        IsEnabled = False

        Dim tmr As New System.Timers.Timer(5000)

        AddHandler tmr.Elapsed,
        Sub()
            ' Elapsed fires on a thread-pool thread, so Close is marshalled to the UI dispatcher.
            ' The timer is disposed there because it repeats by default.
            Dispatcher.BeginInvoke(Sub()
                                       tmr.Dispose()
                                       close()
                                   End Sub)
        End Sub

        tmr.Start()
    End Sub
End Class
