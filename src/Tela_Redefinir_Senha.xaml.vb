' A password window checks a new password against its confirmation, encrypts it and saves it to
' the employee record chosen by the order number passed to the constructor. The screen mode set in
' the constructor decides whether the cancel button shows and whether the expired-password flag is
' cleared. After a save, the encrypted value can be read through Senha. The window closes whether
' the save succeeds or fails. Key handling suppresses F4 after Alt and maps F2 to confirm.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

''' <summary>
''' Lógica interna para Tela_Redefinir_Senha.xaml
''' </summary>
Partial Public Class Tela_Redefinir_Senha

    ''' <summary>
    ''' Identifies the employee row that Acha1_Troca_Senha loads before the password is rewritten.
    ''' </summary>
    Private _Ordem_Funcionario As Integer
    Private _Tipo_Tela As Tipo_Tela_Senha

    ''' <summary>
    ''' Senha_Expirada keeps the XAML layout; Trocar_Senha shows the cancel button and changes the
    ''' title.
    ''' </summary>
    Public Enum Tipo_Tela_Senha
        Senha_Expirada
        Trocar_Senha
    End Enum

    Private Tela_Pai_Tela_Raiz As FrameworkElement
    Private Tela_Pai_Tela_Em_Si As Grid

    ''' <summary>
    ''' Set once a SystemKey Alt arrives; no code in this class clears it.
    ''' </summary>
    Private _Alt_Pressionado As Boolean

    ''' <summary>
    ''' Stays unset until a save succeeds, then holds the encrypted password for callers to read
    ''' after the window closes.
    ''' </summary>
    Private _Senha As String
    Public Property Senha As String
        Get
            Return _Senha
        End Get
        Set(value As String)
            _Senha = value
        End Set
    End Property

    Public Sub New(Elemento As FrameworkElement, Container As Grid, Tipo_Tela As Tipo_Tela_Senha, Ordem_Funcionario As Integer)
        InitializeComponent()

        Tela_Pai_Tela_Raiz = Elemento
        Tela_Pai_Tela_Em_Si = Container

        _Ordem_Funcionario = Ordem_Funcionario
        _Tipo_Tela = Tipo_Tela

        If Tipo_Tela = Tipo_Tela_Senha.Trocar_Senha Then
            Me.B_Cancelar_Senha.Visibility = Visibility.Visible
            Me.Cab_Nome.Text = "Trocar Senha"
        End If

        ' WPF only accepts AllowsTransparency before the window is shown, so it is set in the
        ' constructor.
        Me.AllowsTransparency = True
    End Sub

    Private Sub Tela_Redefinir_Senha_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' While Alt is held, WPF reports keys through SystemKey rather than Key, so Alt and F4 are
        ' checked there.
        If e.SystemKey = Key.LeftAlt Or e.SystemKey = Key.RightAlt Then
            _Alt_Pressionado = True
        Else
            If e.SystemKey = Key.F4 And _Alt_Pressionado Then
                ' Marking Alt+F4 handled keeps the window open, so it can only be left through
                ' confirm or cancel.
                e.Handled = True
                Exit Sub
            End If
        End If

        Select Case e.Key
            Case Key.F2
                e.Handled = True
                B_Confirma_Senha_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Redefinir_Senha_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub Tela_Redefinir_Senha_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDoubleClick
        ' Handling double-clicks in the preview phase stops child controls from reacting to them.
        e.Handled = True
    End Sub

    Private Sub B_Cancelar_Senha_Click() Handles B_Cancelar_Senha.Click
        Me.Close()
    End Sub

    Private Sub B_Confirma_Senha_Click() Handles B_Confirma_Senha.Click
        If Nova_Senha.Password = "" Then
            Dialogo_Modal.Mostrar("Atenção", "O campo 'Nova Senha' deve ser preenchido.", Nova_Senha, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Nova_Senha.Focus()
            Exit Sub
        End If

        ' The check ignores case, so "Abc" and "ABC" match, but the original-case text is what
        ' gets encrypted.
        If UCase(Nova_Senha.Password) <> UCase(Confirmar_Senha.Password) Then
            Dialogo_Modal.Mostrar("Atenção", "As senhas digitadas não coincidem. Favor corrigir.", Confirmar_Senha, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Confirmar_Senha.Focus()
            Exit Sub
        End If

        Dim classe As New Classe_Funcionarios(True, False)
        Try
            classe.Acha1_Troca_Senha(_Ordem_Funcionario)

            classe.Linha.Senha = Extensoes_Criptografia_Shop8.Criptografa_Texto2(Nova_Senha.Password)

            ' Only expired mode clears the flag; Trocar_Senha saves it unchanged.
            If _Tipo_Tela = Tipo_Tela_Senha.Senha_Expirada Then
                classe.Linha.Senha_Expirada = False
            End If

            classe.Gravar_Linha()

            Me.Senha = classe.Linha.Senha

            Dialogo_Modal.Mostrar("Atenção", "A redefinição de senha foi realizada com sucesso.", Me, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
        Catch ex As Exception
            Dialogo_Modal.Mostrar("Erro", "Ocorreu um erro ao redefinir a senha, entre em contato com o suporte técnico.", Me, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
        End Try

        ' Reached after both success and error.
        Me.Close()
    End Sub

    Private Sub Nova_Senha_GotFocus(sender As Object, e As RoutedEventArgs) Handles Nova_Senha.GotFocus
        ' Selecting everything on focus lets a retyped password replace the old text.
        Nova_Senha.SelectAll()
    End Sub

    Private Sub Confirmar_Senha_GotFocus(sender As Object, e As RoutedEventArgs) Handles Confirmar_Senha.GotFocus
        Confirmar_Senha.SelectAll()
    End Sub
End Class
