' Manages the employee list for a cash-box transfer inside a parent Tela_Caixas screen, which must
' be assigned to Tela_Pai before any button is used. A checkbox fades the list grid in or out. The
' add button opens a multi-selection employee search popup, and its
' Terminou_Pesquisa_Selecao_Multipla event hands the chosen employees to the parent controller.
' The remove button asks for confirmation and then removes the selected rows through the same
' controller. The parent's side search is disabled while the popup is open and re-enabled when the
' selection ends, and every add or remove raises the "Existe_Funcionarios_Transferencia" property
' change.
Imports S9_Classes
Imports S9_Funcoes

Imports JaltaRioControls
Imports S9_Classe_Dados

Public Class UC_Caixas_Transferir_Caixa
    ''' <summary>
    ''' Referencia para a tela Pai deste Controle.
    ''' </summary>
    Public Property Tela_Pai As Tela_Caixas

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the selection handler follows whichever search
    ''' instance is assigned. A new instance replaces the old one on every add click.
    ''' </summary>
    Private WithEvents _Funcionario As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, _
                                               S9_Classe_Dados.Funcionarios, _
                                               S9_Classe_Dados.Funcionarios, _
                                               S9_Classes.Classe_Funcionarios, _
                                               S9_Telas.Tela_Funcionarios)
    ''' <summary>
    ''' Held between clicks so that a second click while the help popup is still open does not stack
    ''' another popup.
    ''' </summary>
    Dim dep As S9_Telas.Ajuda_Transferir_Caixa_Caixas

#Region "Tela"

    Private Sub B_Ajuda_Transferir_Caixa_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Transferir_Caixa.MouseUp
        ' A new help popup is created only when none exists yet or the previous one has closed.
        If dep Is Nothing OrElse dep.Situacao = JaltaRioPopup_Situacao.Fechado Then

            dep = New Ajuda_Transferir_Caixa_Caixas
            dep.Mostrar(Me, B_Ajuda_Transferir_Caixa)

        End If
    End Sub

    Private Sub CheckBox_Funcionarios_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Transferir_Caixa.Checked

        ' The grid is made visible before the fade-in starts, because a collapsed element would
        ' not show the animation.
        Grid_Lista_Transferir_Caixa.Visibility = Windows.Visibility.Visible

        Call JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Lista_Transferir_Caixa, 0, 1, 150)

    End Sub

    Private Sub CheckBox_Funcionarios_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Transferir_Caixa.Unchecked

        ' The grid fades from 1 to 0 over 150 and is collapsed only in the completion callback.
        Call JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Lista_Transferir_Caixa, 1, 0, 150, , _
                                                       Sub()

                                                           ' The checkbox may be checked again during the fade.
                                                           ' Without this test, the grid would collapse even
                                                           ' though the list should now be shown.
                                                           If Me.CheckBox_Funcionarios_Transferir_Caixa.IsChecked = False Then
                                                               Grid_Lista_Transferir_Caixa.Visibility = Windows.Visibility.Collapsed
                                                           End If

                                                       End Sub)
    End Sub

    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Funcionario_Transferir_Caixa.Click

        ' Disabled while the search popup is open. It is re-enabled in the selection handler when
        ' the search finishes.
        Tela_Pai.Busca_Lateral.IsEnabled = False

        'FUNCIONÁRIOS
        Me._Funcionario = New S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios,
                                                          S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, S9_Telas.Tela_Funcionarios)("Funcionários - Busca",
                                              {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, UserControl_Filtro:=New Tela_Funcionarios_Busca_Filtro)

        ' Attached to the freshly created instance, so each search gets exactly one handler.
        ' Photos are searched only while the "Busca_Completa_Funcionarios" template is active and
        ' are turned off for the other two templates.
        AddHandler _Funcionario.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                      _Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

                                                  End Sub

        'SETA TAMANHO DE FILTRO DESEJADO.
        Call Me.Tela_Pai._DChecker.Forcar_Carregar(True)
        ' Limits the search filter to three records per page.
        _Funcionario.Controlador.Controlador_Filtro.Registros_Pagina = 3

        ' The popup opens anchored to the add button, with a 30/25 margin. Focus is handed back to
        ' that same button afterwards.
        Me._Funcionario.Abrir_Selecao(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.B_Adicionar_Funcionario_Transferir_Caixa, ,
                                          New Thickness(30, 25, 30, 25), Me.B_Adicionar_Funcionario_Transferir_Caixa)

    End Sub

    Private Sub B_Apagar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Funcionario_Transferir_Caixa.Click

        ' With nothing selected, a warning dialog is shown and nothing is removed.
        If Me.Lista_Funcionarios_Transferir_Caixa.SelectedItems.Count = 0 Then

            Dim Dialogo_Aviso As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si,
                                                        "Remover", "Selecione ao menos um funcionário para remover.", Nothing, Nothing, False, "",
                                                        S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Funcionario_Transferir_Caixa,
                                                        False, "", True, False)
        Else

            Call Me.Tela_Pai._DChecker.Forcar_Carregar(True)

            ' The selection is copied into a new list before the dialog opens. This list travels
            ' with the dialog as its additional parameters, so removal uses the rows that were
            ' selected when the button was clicked.
            Dim Lista_Apagar As New List(Of View_Caixas_Funcionarios_Transferencia)
            Lista_Apagar.AddRange(From A In Me.Lista_Funcionarios_Transferir_Caixa.SelectedItems
                                  Select CType(A, View_Caixas_Funcionarios_Transferencia))


            ' The default button is "Não", so confirming requires an explicit choice of "Sim".
            Dim Dialogo_Confirmacao As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si,
                                                        "Remover", "Deseja realmente remover o(s) funcionário(s) selecionado(s)?",
                                                        New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                                        S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Lista_Apagar, Me.B_Apagar_Funcionario_Transferir_Caixa,
                                                        False, "", True, False)


            AddHandler Dialogo_Confirmacao.Dialogo_Concluido, Sub(Dialogo_Mensagem As S9_Funcoes.Dialogo, Parametros As S9_Funcoes.Dialogo_Concluido_EventArgs)

                                                                  ' Only "Não" cancels. Any other selected button
                                                                  ' value goes on to remove the rows.
                                                                  If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                                  Dim Lista As List(Of View_Caixas_Funcionarios_Transferencia) =
                                                                      CType(Parametros.Parametros_Adicionais, List(Of View_Caixas_Funcionarios_Transferencia))

                                                                  Try

                                                                      ' Rows are removed one at a time by
                                                                      ' Ordem_Funcionario. If one removal throws, the rows
                                                                      ' after it are skipped, and those already removed
                                                                      ' stay removed.
                                                                      For i = 0 To Lista.Count - 1

                                                                          Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Transferencia.Remove_Funcionario(Lista(i).Ordem_Funcionario)

                                                                      Next
                                                                      Me._Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Transferencia")

                                                                      ' Once the list is empty, focus returns to the add
                                                                      ' button instead of the remove button.
                                                                      If Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Transferencia.Lista.Count = 0 Then
                                                                          Dialogo_Mensagem.Retorno_Foco = Me.B_Adicionar_Funcionario_Transferir_Caixa
                                                                      End If

                                                                  Catch ex As Exception

                                                                      ' Any exception during removal is shown to the user
                                                                      ' as a message, and focus returns to the remove
                                                                      ' button.
                                                                      Call S9_Funcoes.Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si,
                                                                                                       "Atenção", ex.Message, Retorno_Foco:=Me.B_Apagar_Funcionario_Transferir_Caixa)

                                                                  End Try

                                                              End Sub

        End If
    End Sub

#End Region

#Region "Funcionário"

    Private Sub _Funcionario_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As System.Collections.Generic.List(Of Funcionarios)) Handles _Funcionario.Terminou_Pesquisa_Selecao_Multipla

        ' Runs for every outcome, cancelled or not, so the side search never stays disabled after
        ' the popup closes.
        Me.Tela_Pai.Busca_Lateral.IsEnabled = True

        ' A Nothing result does nothing, and an empty selection exits early. Cancelado is not
        ' examined; only the list decides whether employees are added.
        If Entidades_Selecionadas Is Nothing = False Then

            If Entidades_Selecionadas.Count = 0 Then Exit Sub

            Try

                'BLOCO DE CÓDIGO PARA ADICIONAR FUNCIONÁRIOS SELECIONADOS
                Me.Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Transferencia.Adiciona_Funcionarios(Entidades_Selecionadas)
                ' Raised after adding so that bindings depending on whether any transfer employees
                ' exist are refreshed.
                Me.Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Transferencia")

            Catch ex As Exception

                ' If adding fails, the exception message is shown, and focus returns to the add
                ' button so the user can search again.
                Call S9_Funcoes.Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si,
                                               "Atenção", ex.Message, Retorno_Foco:=Me.B_Adicionar_Funcionario_Transferir_Caixa)

            End Try

            'Fim do bloco de codigo responsável por Adicionar todos os Funcionarios Selecionados

        End If

    End Sub

#End Region

End Class
