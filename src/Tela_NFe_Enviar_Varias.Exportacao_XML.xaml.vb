' Exports the XML of a single selected note. It first checks that exactly one row is selected,
' then logs the export with the item's sequence and access key. It then reuses the distribution
' button's handler with the same sender and arguments.
Imports S9_Ambiente.Enumerador
Imports TXTextControl.DocumentServer
Imports S9_Classe_Dados.Util
Imports S9_Email

Partial Public Class Tela_NFe_Enviar_Varias
    Private Async Sub B_VER_XML_Click(sender As Object, e As RoutedEventArgs)
        If DataGrid_NFe.SelectedItem Is Nothing Then
            Exibir_Dialogo("Atenção", "Selecione uma NF-e para exportar.", B_Enviar, False)
            Return
        ElseIf Controlador.Lista_Selecionada.Count > 1 Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Selecione apenas um item na lista para exportar.", B_Enviar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)
            Return
        End If

        Gravar_Log_V2("Exportou XML para NFe de Sequência " & Controlador.Item_Selecionado.Sequencia & ". Chave de acesso " & Controlador.Item_Selecionado.Chave_Acesso)

        ' The selected note's distribution XML, as the Distribuição export writes it.
        B_Distribuicao_Click(sender, e)
    End Sub

End Class
