' Code-behind for a WPF control that lists an employee's history entries and lets the user add,
' edit or delete them. Adding and editing both prepare a row in the parent screen's history
' controller, force the data checker to load, and then show the entry form as an overlay with
' focus on its Data field. Deleting asks for confirmation, removes and logs each selected row,
' writes one summary log, and then saves the list. Double-clicking an item runs the edit handler.
' Tela_Pai must be set before any handler runs.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Public Class UC_Funcionarios_Historico

    ''' <summary>
    ''' Every handler reaches the controller, the data checker, the dialog hosts and logging through
    ''' this, so it must be assigned by the owning screen first.
    ''' </summary>
    Public Property Tela_Pai As Tela_Funcionarios
    ''' <summary>
    ''' Kept in a field so the focus callback passed to Exibir_Tela can reach the form's Data field
    ''' once the form is shown.
    ''' </summary>
    Dim _UC_Novo_Historico As UC_Funcionarios_Historico_Novo_Historico

    ''' <summary>
    ''' Takes no parameters so the double-click handler can call it directly.
    ''' </summary>
    Private Sub B_Editar_Historico_Click() Handles B_Editar_Historico.Click
        If (Me.Lista_Historico.SelectedItem Is Nothing) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Editar", "Selecione um histórico para editar.", CallBack:=Nothing, elemento_foco:=Me.B_Editar_Historico)
            Exit Sub
        End If

        Dim Historico As View_Funcionarios_Historico = Me.Lista_Historico.SelectedItem
        ' The form is built with only Tela_Pai, so the row to edit is chosen here by positioning
        ' the controller on the selected entry's Ordem.
        Tela_Pai.Controlador.Controlador_Historico.Acha1(Historico.Ordem)
        Tela_Pai.DChecker.Forcar_Carregar(True)
        _UC_Novo_Historico = New UC_Funcionarios_Historico_Novo_Historico(Tela_Pai)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Novo_Historico, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, , , , , Sub() Me._UC_Novo_Historico.Data.Focus())
    End Sub

    Private Sub B_Adicionar_Historico_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Historico.Click
        ' Creates the new history row linked to the current employee's Ordem before the same form
        ' is opened.
        Tela_Pai.Controlador.Controlador_Historico.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)
        Tela_Pai.DChecker.Forcar_Carregar(True)
        _UC_Novo_Historico = New UC_Funcionarios_Historico_Novo_Historico(Tela_Pai)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Novo_Historico, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, , , , , Sub() Me._UC_Novo_Historico.Data.Focus())
    End Sub

    Private Sub B_Apagar_Historico_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Historico.Click
        Dim Mensagem As String = ""

        If Me.Lista_Historico.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos um histórico para remover.")
            Exit Sub
        End If

        ' Initial focus is on "Não", so pressing Enter straight away cancels the deletion.
        Dim _Dialogo As New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Deseja realmente remover do banco de dados o(s) histórico(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Inicio_Foco:="Não", elemento_foco:=Me.B_Apagar_Historico)
        AddHandler _Dialogo.Dialogo_Concluido, Sub(d, ev)
                                                   If (d.Botao_Selecionado = "Não") Then Exit Sub

                                                   ' Built before the loop, so the count is the
                                                   ' selection size at the moment of confirmation.
                                                   Dim Log_StdOut As String = "Apagou " & Me.Lista_Historico.SelectedItems.Count() & " histórico(s) do funcionário Ordem:" & Tela_Pai.Controlador.Linha.Ordem & " Código:" & Tela_Pai.Controlador.Linha.Codigo & " Apelido:" & Tela_Pai.Controlador.Linha.Apelido
                                                   ' Walks backwards so that removals do not shift the
                                                   ' indices still to be visited; with 3 selected,
                                                   ' items 2, 1 and then 0 are read.
                                                   For _Contador As Integer = Me.Lista_Historico.SelectedItems.Count() - 1 To 0 Step -1
                                                       Try
                                                           Dim Historico As View_Funcionarios_Historico = Me.Lista_Historico.SelectedItems.Item(_Contador)
                                                           Tela_Pai.Controlador.Controlador_Historico.Remove_Linha(Historico.Ordem)
                                                           Dim Mensagem_Log_Interno As String = "Cargo: " & Historico.Cargo & ", Salario: " & Historico.Salario & ", Descricao: " & Historico.Descricao & "."
                                                           Tela_Pai.Grava_Log("Apagou um histórico. " & Mensagem_Log_Interno, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Dados)


                                                       Catch ex As Exception
                                                           ' Stops at the first failure. Rows already removed
                                                           ' stay removed in the controller, but the summary
                                                           ' log and Gravar_Lista are skipped.
                                                           S9_Funcoes.Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao apagar o histórico." & vbCrLf & vbCrLf & ex.Message)
                                                           Exit Sub
                                                       End Try
                                                   Next

                                                   S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Funcionarios, Util.Log.Enum.Telas.Funcionario_Historico, Util.Log.Enum.Acao_BASICO.Apagou, Log_StdOut)

                                                   ' Saves all removals once, after the loop has
                                                   ' finished.
                                                   Tela_Pai.Controlador.Controlador_Historico.Gravar_Lista()


                                                   ' Focus goes to Delete if rows remain and to Add if
                                                   ' the list is now empty.
                                                   If Tela_Pai.Controlador.Controlador_Historico.Lista_Tem_Registros Then
                                                       Me.B_Apagar_Historico.Focus()
                                                   Else
                                                       Me.B_Adicionar_Historico.Focus()
                                                   End If
                                               End Sub
    End Sub

    Private Sub Lista_Historico_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Historico.MouseDoubleClick
        ' Ignores double-clicks that do not land on a list item.
        If S9_Funcoes.Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        B_Editar_Historico_Click()
    End Sub
End Class
