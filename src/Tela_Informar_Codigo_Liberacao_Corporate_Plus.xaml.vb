' A WPF screen for entering a release code in five segments plus a validity date, bound to a
' Classe_Liberacao object that is loaded on first access. The OK button or F2 saves the row,
' writes a log entry and shows a success dialog that asks the user to restart. A validation
' exception is matched to its field, which gets the error message and is the control passed to the
' error dialog. In mandatory mode, the screen raises Fechou_Obrigatorio after a successful save or
' after the user confirms closing. While typing, focus moves through the segments on its own.
Option Strict Off

Imports System.Data.Linq.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Control
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioHelpInfoProvider
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Shop9Controle
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class Tela_Informar_Codigo_Liberacao_Corporate_Plus
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen to the help system on F1 and to each log entry written on save.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = 66
    ''' <summary>
    ''' Raised only in mandatory mode: after a successful save, or when the user answers "Sim" to
    ''' the close prompt.
    ''' </summary>
    Public Event Fechou_Obrigatorio()
    Private Const MENSAGEM_SUCESSO_GRAVACAO As String = "A liberação foi gravada. Por favor saia do sistema e entre novamente para que as alterações tenham efeito."

    Private _Obrigatorio As Boolean
    ''' <summary>
    ''' Created on the first read, and Acha1(1) is called once before the object is returned; the
    ''' constructor's DataContext assignment makes that first read, so the bindings see the object
    ''' after that call.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Liberacao
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Liberacao
                _Controlador.Acha1(1)
            End If
            Return _Controlador
        End Get
    End Property
    Private _Controlador As Classe_Liberacao

    ''' <summary>
    ''' Obrigatorio controls whether closing needs confirmation and whether Fechou_Obrigatorio is
    ''' raised.
    ''' </summary>
    Public Sub New(Optional Obrigatorio As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call. 
        DataContext = Controlador
        _Obrigatorio = Obrigatorio
    End Sub
    Private Sub B_Ajuda_Servidor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Servidor.MouseUp
        ' A Static local keeps the popup across clicks, so a new one is opened only when none
        ' exists or the previous one is closed, which stops popups from stacking up.
        Static _serverHelpPopup As Ajuda_Servidor
        If (_serverHelpPopup Is Nothing OrElse _serverHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado) Then
            _serverHelpPopup = New Ajuda_Servidor
            _serverHelpPopup.Mostrar(Me, B_Ajuda_Servidor, Nothing)
        End If
    End Sub

    Private Sub Tela_Informar_Codigo_Liberacao_Corporate_Plus_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the element is put back into the visual tree, so this flag
        ' limits the initial focus to the first load.
        Static _initialFocusDone As Boolean = False
        If _initialFocusDone Then Return
        _initialFocusDone = True

        Liberacao1.Focus()
    End Sub

    Private Sub Tela_Informar_Codigo_Liberacao_Corporate_Plus_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled first and reset in Case Else, so only F1, F2 and Escape are consumed; F2
        ' and Escape are consumed even when their action is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Reuses the click handler, with the same enabled check the button applies.
                If B_Ok.IsEnabled Then B_Ok_Click()
            Case Key.Escape
                If Tela_Raiz.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Ok_Click() Handles B_Ok.Click

        Dim Erro As String = ""
        ' Defaults to the OK button, so an unexpected exception still has a control to give the
        ' dialog.
        Dim _Controle As Control = B_Ok
        Dim Campo_Nome As String
        Try
            ' Validation failures surface here as exceptions, so when saving fails, the log entry
            ' and the success path are skipped.
            Controlador.Gravar_Linha()

            ' The message shows the validity date, or "indefinida" when the date is null.
            Gravar_Log(Modulo_Log.Outros, Tela_Enum, Tipo_Log.Alterando_Config, Nivel_Log.Informacao_Superficial,
                       "Informando Código de Liberação Corporate para validade " & If(Controlador.Linha.Data_Validade.HasValue,
                       Controlador.Linha.Data_Validade.Value, "indefinida") & " - NIS: " & Ambiente.Sistema.NIS, 0, 0,
                       Controlador.Linha.Liberacao_Completa & " - NIS: " & Ambiente.Sistema.NIS,
                       Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

            ' Raised before the success dialog is shown, so listeners react without waiting for
            ' the user.
            If _Obrigatorio Then RaiseEvent Fechou_Obrigatorio()
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", MENSAGEM_SUCESSO_GRAVACAO, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_200_50, Nothing, B_Ok, Nothing, "", TextAlignment.Center, False, True, False)
            ' Leaves before the Dialogo label so the error dialog is not shown after a success.
            Exit Sub
        Catch ex As Validacao.Campo_Incorreto
            Erro = ex.Message
            Campo_Nome = ex.Nome_Campo
            Select Case Campo_Nome
                Case "Liberação 1" : _Controle = Liberacao1 : Liberacao1.Mensagem_Erro = ex.Message
                Case "Liberação 2" : _Controle = Liberacao2 : Liberacao2.Mensagem_Erro = ex.Message
                Case "Liberação 3" : _Controle = Liberacao3 : Liberacao3.Mensagem_Erro = ex.Message
                Case "Liberação 4" : _Controle = Liberacao4 : Liberacao4.Mensagem_Erro = ex.Message
                Case "Liberação 5" : _Controle = Liberacao5 : Liberacao5.Mensagem_Erro = ex.Message
                Case "Validade" : _Controle = Data_Validade : Data_Validade.Mensagem_Erro = ex.Message
                ' This combined error sets no field message; it only points the dialog at the
                ' first segment.
                Case "Liberação ou Data de Validade" : _Controle = Liberacao1
            End Select
            GoTo Dialogo
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Erro = ex.Message
            Campo_Nome = ex.Nome_Campo
            Select Case Campo_Nome
                Case "Liberação 1" : _Controle = Liberacao1 : Liberacao1.Mensagem_Erro = ex.Message
                Case "Liberação 2" : _Controle = Liberacao2 : Liberacao2.Mensagem_Erro = ex.Message
                Case "Liberação 3" : _Controle = Liberacao3 : Liberacao3.Mensagem_Erro = ex.Message
                Case "Liberação 4" : _Controle = Liberacao4 : Liberacao4.Mensagem_Erro = ex.Message
                Case "Liberação 5" : _Controle = Liberacao5 : Liberacao5.Mensagem_Erro = ex.Message
                Case "Validade" : _Controle = Data_Validade : Data_Validade.Mensagem_Erro = ex.Message
            End Select
            GoTo Dialogo
        Catch ex As Exception
            ' Any other failure shows its raw message, with B_Ok as the control.
            Erro = ex.Message
        End Try

Dialogo:
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_200_50, Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Non-mandatory screens close with no prompt; in mandatory mode, any answer other than
        ' "Sim" (the default is "Não") cancels the close.
        If _Obrigatorio Then
            If Dialogo_Modal.Mostrar("Atenção", "Esta ação irá fechar o sistema. Tem certeza?", Botoes_Controle_Tela, {"Sim", "Não"}, Nothing, False, "Não", Tamanhos_Dialogo_Modal.Dialogo_200_50) = "Sim" Then
                RaiseEvent Fechou_Obrigatorio()
            Else
                e.Cancelar = True
            End If
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marks double-clicks as handled so they never reach the control bar's own handlers.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The segment lengths are 1, 2, 6, 6 and 4 characters; for example, typing the sixth character
    ''' into Liberacao3 moves focus to Liberacao4. Only an exact length match advances focus, so
    ''' pasted text of another length stays put.
    ''' </summary>
    Private Sub Liberacao1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao1.TextChanged
        If Liberacao1.Text.Length = 1 Then
            Liberacao2.Focus()
        End If
    End Sub
    Private Sub Liberacao2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao2.TextChanged
        If Liberacao2.Text.Length = 2 Then
            Liberacao3.Focus()
        End If
    End Sub
    Private Sub Liberacao3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao3.TextChanged
        If Liberacao3.Text.Length = 6 Then
            Liberacao4.Focus()
        End If
    End Sub
    Private Sub Liberacao4_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao4.TextChanged
        If Liberacao4.Text.Length = 6 Then
            Liberacao5.Focus()
        End If
    End Sub
    Private Sub Liberacao5_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao5.TextChanged
        ' The last segment hands focus to the validity date, finishing the entry sequence.
        If Liberacao5.Text.Length = 4 Then
            Data_Validade.Focus()
        End If
    End Sub
End Class
