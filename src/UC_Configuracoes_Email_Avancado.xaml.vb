' Shows a help popup when its button is released, keeping one popup per control instance.
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes.Extensoes_Criptografia_Shop8

Public Class UC_Configuracoes_Email_Avancado

    Public Overloads Property Tela_Pai As Tela_Configuracoes_Email

    Private Sub B_Ajuda_Avancado_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Avancado.MouseUp

        Static Tela_Ajuda As Ajuda_Avancado

        ' The Static variable keeps the popup between clicks. A new one is built only if none
        ' exists or the user closed the last one, so clicks while it is open do nothing.
        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.FechadoPorInteracao Then
            ' Inicialmente o Popup não existe. Criar e Mostrar.
            Tela_Ajuda = New Ajuda_Avancado
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Avancado, Nothing)
        End If

    End Sub

End Class
