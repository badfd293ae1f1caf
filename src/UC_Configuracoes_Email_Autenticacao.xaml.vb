' Saves the typed password to the parent screen's record when the box loses focus, and opens a
' help popup from a button, keeping one popup per control instance.
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados

Public Class UC_Configuracoes_Email_Autenticacao

    Public Overloads Property Tela_Pai As Tela_Configuracoes_Email

    Private Sub Senha_Autenticacao_Servidor_LostFocus(sender As Object, e As RoutedEventArgs) Handles Senha_Autenticacao_Servidor.LostFocus
        ' This runs on every focus loss, so Tela_Pai must already be set or it throws. It stores
        ' the Criptografa_Texto2 result, not the raw text.
        Tela_Pai.Controlador.Linha.Senha = Extensoes_Criptografia_Shop8.Criptografa_Texto2(Senha_Autenticacao_Servidor.Password)
    End Sub

    Private Sub B_Ajuda_Autenticacao_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Autenticacao.MouseUp

        Static Tela_Ajuda As Ajuda_Autenticacao

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.FechadoPorInteracao Then
            ' Inicialmente o Popup não existe. Criar e Mostrar.
            Tela_Ajuda = New Ajuda_Autenticacao
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Autenticacao, Nothing)
        End If

    End Sub

End Class
