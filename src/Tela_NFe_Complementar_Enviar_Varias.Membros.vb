Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

' The pieces of the complementary NF-e batch sending screen that are filed in Tela_NFe_Complementar.vb
' (a file of pieces of four screens, out of the build): its export and sending, its support XML export and the
' distribution XML button of its grid.
Partial Public Class Tela_NFe_Complementar_Enviar_Varias

    Private Overloads Async Function Exportar_E_Enviar(ByVal SomenteExportar As Boolean) As System.Threading.Tasks.Task
        If DataGrid_NFe.SelectedItems.Count > 0 Then
            ' The export writes the notes' XML into the folder the user chooses.
            Dim Pasta As String = If(SomenteExportar, Classe_Movimento_NFe.Escolher_Pasta("Pasta onde gravar o XML das NF-e"), Nothing)
            If SomenteExportar AndAlso Pasta = "" Then Exit Function
            Await DirectCast(Controlador, Classe_Movimento_NFe).Enviar_NFe_Selecionadas(SomenteExportar, Pasta)

            ' The log is written only after sending or exporting finishes. It is not written if
            ' that call throws.
            Call Grava_Log("NFe(s) complementar(es) " & If(SomenteExportar, "exportada(s)", "enviada(s)"), Funcoes_Util_Dados.Tipo_Log.Outros)
        Else
            Call Exibir_Dialogo(Titulo:="Atenção", Mensagem:=IIf(DataGrid_NFe.SelectedItem Is Nothing, "Selecione pelo menos uma NF-e.", "Esta nota já foi exportada/enviada."))
        End If
    End Function

    Private Async Sub Exportar_XML_Suporte()
        If DataGrid_NFe.SelectedItem Is Nothing Then
            Call Exibir_Dialogo("Atenção", "Selecione uma NF-e para exportar.", Nothing, False)
            Exit Sub
        End If

        ' This is logged before Encontra_Movimento_Selecionado, using Item_Selecionado as it
        ' stands.
        Call Gravar_Log_V2("Exportou XML para NFe Complementar de Sequência " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Sequencia & ". Chave de acesso " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Chave_Acesso)

        Try
            Await DirectCast(Controlador, Classe_Movimento_NFe).Encontra_Movimento_Selecionado()

            Call DirectCast(Controlador, Classe_Movimento_NFe).Exporta_XML(Enumerador.Movimento.NFe.Tipo_XML.Suporte)
        Catch ex As Exception
            Call Exibir_Dialogo("Atenção", ex.Message, Nothing, False)
        End Try
    End Sub

    Private Async Sub B_Distribuicao_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Botao As JaltaRioButton = DirectCast(e.OriginalSource, JaltaRioButton)

        ' The button caption picks the XML type. Any caption other than "Cancelamento" exports the
        ' normal distribution XML. A failure (a note not authorised, not cancelled) is shown.
        Try
            If Botao.Content = "Cancelamento" Then
                ' The selected movement is looked up before logging, so the log reads Item_Selecionado
                ' after the lookup. The support export logs before its lookup.
                Await DirectCast(Controlador, Classe_Movimento_NFe).Encontra_Movimento_Selecionado()

                Call Gravar_Log_V2("Exportou XML de Distribuição de cancelamento da Sequência " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Sequencia & ". Chave de acesso " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Chave_Acesso)
                Call DirectCast(Controlador, Classe_Movimento_NFe).Exporta_XML(Enumerador.Movimento.NFe.Tipo_XML.Distribuicao_Cancelamento)
            Else
                Await DirectCast(Controlador, Classe_Movimento_NFe).Encontra_Movimento_Selecionado()

                Call Gravar_Log_V2("Exportou XML de Distribuição da Sequência " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Sequencia & ". Chave de acesso " & DirectCast(Controlador, Classe_Movimento_NFe).Item_Selecionado.Chave_Acesso)
                Call DirectCast(Controlador, Classe_Movimento_NFe).Exporta_XML(Enumerador.Movimento.NFe.Tipo_XML.Distribuicao)
            End If
        Catch ex As Exception
            Call Exibir_Dialogo("Atenção", ex.Message, Nothing, False)
        End Try
    End Sub


End Class
