' Code-behind for an advanced section of the bank account screen: it keeps a list of employees
' tied to the account, opens a branch lookup and shows a help popup. Adding opens a multi-select
' employee search, and its completion event passes the chosen employees to the parent controller's
' employee-account controller. Removing first asks for confirmation and then removes each selected
' row by employee code. Both paths raise "Habilita_Botoes_Lista_Funcionarios" afterwards. Every
' handler reaches the screen through Tela_Pai, so it must be set before any button is used.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Partial Public Class UC_Contas_Bancarias_Avancado

    Public Property Tela_Pai As Tela_Contas_Bancarias

    ''' <summary>
    ''' Declared WithEvents so the completion handler below follows whichever instance was last
    ''' assigned here; each click of the add button replaces it.
    ''' </summary>
    Dim WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Sub CheckBox_Funcionarios_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios.Checked
        Grid_Lista.Exibir()
    End Sub

    Private Sub CheckBox_Funcionarios_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios.Unchecked
        ' The callback tests the box again when it runs, so if the box was checked again in the
        ' meantime the grid is not collapsed.
        Grid_Lista.Ocultar(, , Sub() If CheckBox_Funcionarios.IsChecked = False Then Grid_Lista.Visibility = Visibility.Collapsed)
    End Sub

    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Funcionario.Click
        Tela_Pai.DChecker.PreviewEventos()

        ' The side search stays disabled until the completion handler below turns it back on,
        ' including when the search is cancelled.
        Tela_Pai.Busca_Lateral.IsEnabled = False
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , "Últimos Acessados", , , , , , New Classe_Funcionarios(False, False))

        ' Only the "Busca_Completa_Funcionarios" template turns photo searching on; switching to
        ' either of the other two templates turns it off.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            ' Results are paged three records at a time.
            .Registros_Pagina = 3
        End With
        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Adicionar_Funcionario, , New Thickness(30, 25, 30, 25), B_Adicionar_Funcionario)
    End Sub

    Private Sub B_Apagar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Funcionario.Click

        ' With nothing selected, only an informational dialog is shown and nothing is removed.
        If Lista_Funcionarios.SelectedItems.Count = 0 Then
            Dim Dialogo_Mensagem As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um funcionário para remover.", , , , , Tamanhos_Dialogo_Modal.Pequeno, , B_Apagar_Funcionario)
            Exit Sub
        End If

        ' The selected rows are copied into a separate list that travels with the dialog as its
        ' extra parameters. A later change to the selection does not affect what gets removed.
        Dim Codigos_Remocao As New List(Of View_Contas_Bancarias_Funcionarios)
        Codigos_Remocao.AddRange(From A As View_Contas_Bancarias_Funcionarios In Lista_Funcionarios.SelectedItems _
                                 Select A)

        Dim Dialogo_A_Remover As New Dialogo(_Tela_Pai.Tela_Raiz,
                                              _Tela_Pai.Tela_Em_Si,
                                              "Remover",
                                              "Deseja realmente remover o(s) funcionário(s) selecionado(s) ?",
                                                  {"Sim", "Não"},
                                                  {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                   ,
                                                  "Não",
                                                   ,
                                                  Codigos_Remocao,
                                                  B_Apagar_Funcionario)
        ' Runs when the confirmation closes. Any button other than "Não" goes on to remove the
        ' rows.
        AddHandler Dialogo_A_Remover.Dialogo_Concluido, Sub(Dialogo_Mensagem, Parametros)
                                                            If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub
                                                            Dim Mensagem_Erro As String = ""
                                                            Dim Lista_Remocao As List(Of View_Contas_Bancarias_Funcionarios) = CType(Parametros.Parametros_Adicionais, List(Of View_Contas_Bancarias_Funcionarios))
                                                            Try

                                                                For I As Integer = 0 To Lista_Remocao.Count - 1
                                                                    ' Rows are removed one at a time by employee code.
                                                                    ' If a removal throws, the rows before it stay
                                                                    ' removed and the rest are skipped.
                                                                    _Tela_Pai.Controlador.Controlador_Funcionarios_Contas_Bancarias.Remove_Funcionario(Lista_Remocao(I).Codigo_Funcionario)
                                                                Next
                                                                ' When the list becomes empty, focus goes to the add
                                                                ' button instead of the remove button that was
                                                                ' passed to the dialog.
                                                                If _Tela_Pai.Controlador.Controlador_Funcionarios_Contas_Bancarias.Lista.Count = 0 Then
                                                                    Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Funcionario
                                                                End If
                                                                ' Raises a property change so bindings on the list
                                                                ' buttons re-evaluate after removal.
                                                                Tela_Pai.Controlador.Envia_Propriedade_Alterada("Habilita_Botoes_Lista_Funcionarios")


                                                            Catch Ex As Exception
                                                                Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Ex.Message)
                                                            End Try
                                                        End Sub

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        _Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", CheckBox_Funcionarios, , Filial_Busca.Text, , , , , , , New Thickness(200, 70, 200, 70), Filial_Busca, , , , , , True, True, True)
    End Sub

    Dim Popup_Ajuda_Restringir As Ajuda_Restringir_Funcionarios_Contas_Bancarias
    Private Sub B_Ajuda_Restringir_Funcionarios_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Restringir_Funcionarios.MouseUp
        ' A new popup is created only when none exists or the previous one is closed, so repeated
        ' clicks do not stack popups.
        If Popup_Ajuda_Restringir Is Nothing OrElse Popup_Ajuda_Restringir.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Restringir = New Ajuda_Restringir_Funcionarios_Contas_Bancarias
            Popup_Ajuda_Restringir.Mostrar(Me, B_Ajuda_Restringir_Funcionarios)
        End If
    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Funcionarios)) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa_Selecao_Multipla
        Tela_Pai.Busca_Lateral.IsEnabled = True
        ' The side search is re-enabled before this check, so a cancelled or empty selection still
        ' restores it.
        If Entidades_Selecionadas Is Nothing OrElse Entidades_Selecionadas.Count = 0 Then Exit Sub
        Try
            Tela_Pai.Controlador.Controlador_Funcionarios_Contas_Bancarias.Adiciona_Funcionarios(Entidades_Selecionadas)
            ' Raised only after the employees were added without an exception, so the list buttons
            ' refresh against the new contents.
            Tela_Pai.Controlador.Envia_Propriedade_Alterada("Habilita_Botoes_Lista_Funcionarios")
        Catch ex As Exception
            ' On failure the message is shown in a small dialog, and focus returns to the add
            ' button.
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,,, "", Tamanhos_Dialogo_Modal.Pequeno,, B_Adicionar_Funcionario,,,,, True)
        End Try
    End Sub

End Class
