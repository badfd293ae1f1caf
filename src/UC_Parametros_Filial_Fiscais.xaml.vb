Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Utilitarios_Dados

Public Class UC_Parametros_Filial_Fiscais

    ''' <summary>
    ''' Parent screen; nothing here assigns it, so a caller must set Tela_Pai before any button or
    ''' list event fires.
    ''' </summary>
    Private _Tela_Pai As Tela_Parametros_Filial

#Region "Propriedades"

    Public Property Tela_Pai As Tela_Parametros_Filial
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Opens the inscription editor for the row Controlador_IE_Substituto already holds, so callers
    ''' must call Nova_Linha or Acha1 first.
    ''' </summary>
    Public Sub Inserir_Tela_IE_Substituto(Optional Editando As Boolean = False)
        Dim Tela As New UC_Parametros_Filial_Fiscais_Nova_IE_Subst_Trib With {.Tela_Pai = Tela_Pai}
        ' While editing, the state combo is locked so an existing row keeps its state; only a new
        ' row lets it be chosen.
        Tela.Combo_UF.IsEnabled = Not Editando
        ' The popup binds to the shared controller rather than a copy, so it works on the row
        ' prepared just before.
        Tela.DataContext = Tela_Pai.Controlador.Controlador_IE_Substituto

        Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True,
                    Sub()
                        If Editando Then
                            Tela.IE_Substituto.Focus()
                        Else
                            Tela.Combo_UF.Focus()
                        End If
                    End Sub,
                    Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the percentage label, field and help button only for regime code 1.
    ''' </summary>
    Private Sub Cod_reg_tributario_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Cod_reg_tributario.SelectionChanged
        Dim Selecionado As Enum_Combo = Cod_reg_tributario.SelectedItem

        ' A cleared combo leaves the three controls as they were.
        If Selecionado Is Nothing Then Exit Sub

        ' The second argument is True only when Codigo is exactly 1; every other code passes False
        ' to all three controls.
        If Selecionado.Codigo <> 1 Then
            SetVisibilidade_Atual(Perc_Aprov_Text, False, Visibility.Collapsed, Nothing)
            SetVisibilidade_Atual(Perc_Aproveitamento, False, Visibility.Collapsed, Nothing)
            SetVisibilidade_Atual(B_Ajuda_Perc_Aprov, False, Visibility.Collapsed, Nothing)
        Else
            SetVisibilidade_Atual(Perc_Aprov_Text, True, Visibility.Collapsed, Nothing)
            SetVisibilidade_Atual(Perc_Aproveitamento, True, Visibility.Collapsed, Nothing)
            SetVisibilidade_Atual(B_Ajuda_Perc_Aprov, True, Visibility.Collapsed, Nothing)
        End If
    End Sub

    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        ' The new row is created with the parent controller's current Linha.Ordem before the
        ' editor opens.
        Tela_Pai.Controlador.Controlador_IE_Substituto.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)
        Inserir_Tela_IE_Substituto()
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' With nothing selected, a message is shown and focus returns to B_Apagar; nothing is
        ' removed.
        If Lista_IE_Subst_Trib.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um estado para remover.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           B_Apagar,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            Exit Sub
        End If

        ' Called before the confirmation opens, as B_Editar_Click does before editing.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Dialogo_Remover As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) inscrição(ões) selecionada(s)?",
                       {"Sim", "Não"},
                       {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                       False,
                       "Não",
                       Tamanhos_Dialogo_Modal.Medio,
                       Nothing,
                       B_Apagar,
                       False,
                       "",
                       True,
                       False)

        ' The removal itself happens only when this dialog finishes, in Dialogo_Concluido.
        AddHandler Dialogo_Remover.Dialogo_Concluido, AddressOf Dialogo_Concluido
    End Sub

    ''' <summary>
    ''' Only the "Não" answer stops here; any other Botao_Selecionado value goes on to remove.
    ''' </summary>
    Private Sub Dialogo_Concluido(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then Exit Sub

        ' The count is taken first, because removing items from the bound list also drops them
        ' from the selection.
        Dim Quantidade_Removida As Integer = Lista_IE_Subst_Trib.SelectedItems.Count
        ' Runs from the last index down, so each removal shrinks SelectedItems behind the loop and
        ' never shifts an index still to be read; with 3 selected it reads 2, 1, 0.
        For I As Integer = Lista_IE_Subst_Trib.SelectedItems.Count - 1 To 0 Step -1
            Tela_Pai.Controlador.Controlador_IE_Substituto.Lista.Remove(Lista_IE_Subst_Trib.SelectedItems(I))
        Next

        ' The whole list is saved once, after all removals, and the log line follows with the
        ' removed count.
        Tela_Pai.Controlador.Controlador_IE_Substituto.Gravar_Lista()

        Tela_Pai.Grava_Log("Removeu " & Quantidade_Removida & " registro(s) -  Inscrição Estadual",
                                            Funcoes_Util_Dados.Tipo_Log.Exclusao)

        ' When the list is now empty, focus returns to B_Adicionar instead of the delete button.
        If Tela_Pai.Controlador.Controlador_IE_Substituto.Lista.Count = 0 Then d.Retorno_Foco = B_Adicionar
    End Sub

    Private Sub B_Ajuda_Perc_Aprov_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Perc_Aprov.MouseUp
        ' Static keeps one popup per control instance across clicks.
        Static Ajuda_Perc_Aprov As Ajuda_Perc_Aprov

        ' A new popup is built only when none exists yet or the last one is hidden, so clicking
        ' while it is open does not stack a second one.
        If Ajuda_Perc_Aprov Is Nothing OrElse Ajuda_Perc_Aprov.Situacao = JaltaRioPopup_Situacao.Oculto Then
            Ajuda_Perc_Aprov = New Ajuda_Perc_Aprov

            Ajuda_Perc_Aprov.Mostrar(Me, B_Ajuda_Perc_Aprov, Nothing)
        End If
    End Sub

    Private Sub Lista_IE_Subst_Trib_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_IE_Subst_Trib.MouseDoubleClick
        ' Double clicks that do not pass this check are ignored, so only a hit on a list item
        ' starts an edit.
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub

        B_Editar_Click()
    End Sub

    Private Sub B_Editar_Click() Handles B_Editar.Click
        ' Editing needs exactly one selection: zero and more than one each show their own message
        ' and return focus to B_Editar.
        If Lista_IE_Subst_Trib.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Editar", "Selecione ao menos um estado para editar.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           B_Editar,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            Exit Sub
        ElseIf Lista_IE_Subst_Trib.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Editar", "Selecione apenas um estado para editar.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           B_Editar,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        ' Acha1 loads the selected row by its Ordem into the controller, which the editor opened
        ' next is bound to.
        With DirectCast(Lista_IE_Subst_Trib.SelectedItem, Filiais_IE_Substituto)
            Tela_Pai.Controlador.Controlador_IE_Substituto.Acha1(.Ordem)
        End With

        Inserir_Tela_IE_Substituto(True)
    End Sub

    Private Sub Operacao_Estadual_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Estadual.Clicou_Lupa
        ' Opens the search for Operacao_Estadual, starting from the field's current text and
        ' passing both the regime combo and the field itself.
        Tela_Pai.Controlador.Detalhe_Operacao_Estadual.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Saída - Busca",
                                                                  Cod_reg_tributario,
                                                                  Nothing,
                                                                  Operacao_Estadual.Text,
                                                                  Nothing,
                                                                  Nothing,
                                                                  Nothing,
                                                                  "",
                                                                  Nothing,
                                                                  Nothing,
                                                                  New Thickness(),
                                                                  Operacao_Estadual,
                                                                  False,
                                                                  False,
                                                                  Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                  Nothing,
                                                                  0,
                                                                  True,
                                                                  True,
                                                                  True,
                                                                  "")
    End Sub

    Private Sub B_Ajuda_Operacoes_Fiscais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Operacoes_Fiscais.MouseUp
        ' Same one-popup rule as the other help buttons: a new popup is made only when none exists
        ' or it is hidden.
        Static Ajuda_Operacoes_Fiscais As Ajuda_Operacoes_Fiscais

        If Ajuda_Operacoes_Fiscais Is Nothing OrElse Ajuda_Operacoes_Fiscais.Situacao = JaltaRioPopup_Situacao.Oculto Then
            Ajuda_Operacoes_Fiscais = New Ajuda_Operacoes_Fiscais

            Ajuda_Operacoes_Fiscais.Mostrar(Me, B_Ajuda_Operacoes_Fiscais, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Operacao_Estadual_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Operacao_Estadual.MouseUp
        ' Shows Ajuda_Operacao_Estadual_Fiscal beside its button, again reusing the popup while it
        ' is visible.
        Static Ajuda_Operacao_Estadual As Ajuda_Operacao_Estadual_Fiscal

        If Ajuda_Operacao_Estadual Is Nothing OrElse Ajuda_Operacao_Estadual.Situacao = JaltaRioPopup_Situacao.Oculto Then
            Ajuda_Operacao_Estadual = New Ajuda_Operacao_Estadual_Fiscal

            Ajuda_Operacao_Estadual.Mostrar(Me, B_Ajuda_Operacao_Estadual, Nothing)
        End If
    End Sub

End Class
