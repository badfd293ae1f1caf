' Forwards the copy-details button click from this user control to the ServiceOrderImportScreen
' that contains it, found by walking up the visual tree.
Imports System.Windows
Imports JaltaRio_Funcoes.Arvore_Visual

Partial Public Class UC_Importa_Ordem_Servico_Detalhes

#Region "  Atributos  "

    Private ReadOnly Property Tela_Pai As ServiceOrderImportScreen
        Get
            ' Searched again on every access, so it follows the control's current place in the
            ' visual tree.
            Return Localiza_Visual_Parent(Of S9_Telas.ServiceOrderImportScreen)(Me, Nothing)
        End Get
    End Property

#End Region

#Region "  Botões da Tela  "

    Private Sub B_Copiar_Detalhes_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Detalhes.Click

        Tela_Pai.B_Copiar_Detalhes_Click()

    End Sub

#End Region

End Class
