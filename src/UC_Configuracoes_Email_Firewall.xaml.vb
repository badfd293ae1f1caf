' Opens the firewall help popup when its button is released, reusing a single popup for each
' control instance.
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes.Extensoes_Criptografia_Shop8
Imports S9_Classe_Dados

Public Class UC_Configuracoes_Email_Firewall

    Public Overloads Property Tela_Pai As Tela_Configuracoes_Email

    Private Sub B_Ajuda_Firewall_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Firewall.MouseUp

        Static Tela_Ajuda As Ajuda_Firewall

        ' The popup is rebuilt and shown only when there is none yet or it was closed by
        ' interaction. Otherwise the open popup is left as is.
        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.FechadoPorInteracao Then
            ' Inicialmente o Popup não existe. Criar e Mostrar.
            Tela_Ajuda = New Ajuda_Firewall
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Firewall, Nothing)
        End If

    End Sub

End Class
