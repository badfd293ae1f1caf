' Collects a new password twice and reports the outcome through two events, leaving any saving to
' the handler of Confirmou_Alteracao. Saving rejects an empty password or a mismatched
' confirmation with a modal dialog on the parent screen's root that refocuses the faulty field. F2
' and Escape mirror the save and back buttons, and an expired-password help popup opens on
' request.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Funcoes
Imports JaltaRioControls


Public Class UC_Funcionarios_Cadastrais_Nova_Senha

    Dim _Tela_Pai As UC_Funcionarios_Cadastrais

    Public Event Cancelou_Alteracao()
    Public Event Confirmou_Alteracao()

    Public Sub New(Tela_Pai As UC_Funcionarios_Cadastrais)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai

    End Sub

    Private Sub B_Voltar_Senha_Click() Handles B_Voltar_Senha.Click

        RaiseEvent Cancelou_Alteracao()

    End Sub

    Private Sub B_Gravar_Senha_Click() Handles B_Gravar_Senha.Click

        If Nova_Senha.Password = "" Then
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Senha não gravada", "O campo 'Nova Senha' deve ser preenchido.", tamanho:=Tamanhos_Dialogo_Modal.Medio, objeto_foco:=Nova_Senha)
            Exit Sub
        End If

        'Confirma Senha
        If UCase(Nova_Senha.Password) <> UCase(Confirmar_Senha.Password) Then
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Senha não gravada", "As senhas digitadas não são iguais. Favor corrigir.", tamanho:=Tamanhos_Dialogo_Modal.Medio, objeto_foco:=Confirmar_Senha)
            Exit Sub
        End If


        ' Reached only after both checks pass; the event carries no password value.
        RaiseEvent Confirmou_Alteracao()


    End Sub

    Private Sub UC_Funcionarios_Cadastrais_Nova_Senha_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Trata da tecla salvar (F2)
        If e.Key = Key.F2 Then

            e.Handled = True

            ' F2 is consumed even when saving is disabled; focusing the button first moves focus
            ' off the password boxes before validation runs.
            If B_Gravar_Senha.IsEnabled Then
                B_Gravar_Senha.Focus()
                B_Gravar_Senha_Click()
            End If


        End If

        'Trata da tecla voltar
        If e.Key = Key.Escape Then
            e.Handled = True

            B_Voltar_Senha_Click()

        End If
    End Sub

    ''' <summary>
    ''' Selecting everything on focus lets typing replace the old entry.
    ''' </summary>
    Private Sub Nova_Senha_GotFocus(sender As Object, e As RoutedEventArgs) Handles Nova_Senha.GotFocus

        Nova_Senha.SelectAll()

    End Sub
    Private Sub Confirmar_Senha_GotFocus(sender As Object, e As RoutedEventArgs) Handles Confirmar_Senha.GotFocus

        Confirmar_Senha.SelectAll()

    End Sub

    Dim Janela_Ajuda_Senha_Expirada As Ajuda_Senha_Expirada
    Private Sub B_Ajuda_Senha_Expirada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Senha_Expirada.MouseUp

        ' A new popup is built only when none exists or the previous one was closed, so repeated
        ' clicks don't stack popups.
        If Janela_Ajuda_Senha_Expirada Is Nothing OrElse Janela_Ajuda_Senha_Expirada.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Janela_Ajuda_Senha_Expirada = New Ajuda_Senha_Expirada
            Janela_Ajuda_Senha_Expirada.Mostrar(Me, Me.B_Ajuda_Senha_Expirada)
        End If

    End Sub

End Class
