' Opens a help popup, anchored to its button, when that button gets a mouse-up.
Imports System.Windows.Controls

Public Class UC_Movimento_Ordem_Servico_Configuracoes_Gerais_Detalhes

    Private _Ajuda As Ajuda_Config_Gerais_Campos_Detalhes
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais

    Private Sub B_Ajuda_Config_Gerais_Campos_Detalhes_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Config_Gerais_Campos_Detalhes.MouseUp
        ' A new popup is made only when none exists or the last one was closed, so clicks while it
        ' is open do nothing.
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda = New Ajuda_Config_Gerais_Campos_Detalhes

            _Ajuda.Mostrar(Me, B_Ajuda_Config_Gerais_Campos_Detalhes, Nothing)
        End If
    End Sub
End Class
