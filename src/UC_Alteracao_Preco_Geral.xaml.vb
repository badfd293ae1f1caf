' Drives the general price-change panel: the user picks one or two price tables, the choice is
' checked, and the product list is loaded through the parent screen's controller with the grid's
' columns shaped to match. Selected products can then be removed from that list after
' confirmation. Every handler reaches the controller, the root screen and the busy indicator
' through Tela_Pai, so the owner must assign it before any event fires. The grid shows
' Controlador_Lista_Produtos.Lista, which Mostrar_Produtos fills and the removal handler shrinks.
' Validation errors appear on the two table combos and are cleared whenever either selection
' changes.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Public Class UC_Alteracao_Preco_Geral

#Region "Variaveis"
    ''' <summary>
    ''' Parent screen. It is Nothing until the owner assigns Tela_Pai, and every handler below
    ''' dereferences it.
    ''' </summary>
    Private _Tela_Pai As Tela_Alteracao_Preco
#End Region

#Region "Propriedades"
    Public Property Tela_Pai() As Tela_Alteracao_Preco
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Alteracao_Preco)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Eventos/Funções"

#Region "Sub-Tabela Filiais"
    Private Sub Busca_Filial_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' Opens the branch search window through the controller, seeded with the text already
        ' typed in Busca_Filial and with Busca_Filial passed as the target control. The other
        ' positional arguments are fixed values.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Check_Precos_Zerados, Nothing, Busca_Filial.Text, _
                                                       Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Busca_Filial, False, False, _
                                                       Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region " Remover "
    Private Sub PART_Remover_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PART_Remover.Click
        ' With nothing selected, a notice anchored at the button is shown and the method stops, so
        ' confirmation is only asked when there is something to remove.
        If DataGrid_Produtos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um produto para remover.", Nothing, Nothing, False, "", _
                           Tamanhos_Dialogo_Modal.Medio, Nothing, PART_Remover, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If

        ' The confirmation offers Sim and Não, with Não as the default. The removal itself runs
        ' later in the Dialogo_Concluido handler, not in this method.
        Dim Dialogo_Remover As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) produto(s) selecionado(s)?", _
                                           New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", _
                                           Tamanhos_Dialogo_Modal.Medio, Nothing, PART_Remover, False, "", True, False)

        AddHandler Dialogo_Remover.Dialogo_Concluido, (Sub(Dialogo As Dialogo, Argumento As S9_Funcoes.Dialogo_Concluido_EventArgs)

                                                           ' Any answer other than Não goes on to remove.
                                                           If Dialogo.Botao_Selecionado = "Não" Then
                                                               Exit Sub
                                                           End If

                                                           ' The selection is copied first, because
                                                           ' SelectedItems changes as the grid is unbound and
                                                           ' items leave the list.
                                                           Dim Itens As New List(Of View_Prod_Serv_Alteracao_Precos)((From Item As View_Prod_Serv_Alteracao_Precos In DataGrid_Produtos.SelectedItems))

                                                           ' The grid is detached from the list while items are
                                                           ' removed, then bound again to the list path so it
                                                           ' shows the smaller list.
                                                           DataGrid_Produtos.SetBinding(ItemsControl.ItemsSourceProperty, "")
                                                           For Each Item In Itens
                                                               Call Tela_Pai.Controlador.Controlador_Lista_Produtos.Lista.Remove(Item)
                                                           Next
                                                           ' When the last product is gone, the grid is hidden
                                                           ' and focus returns to the first table combo. For
                                                           ' example, removing all 3 of 3 rows leaves Count at
                                                           ' 0 and takes this branch.
                                                           If Tela_Pai.Controlador.Controlador_Lista_Produtos.Lista.Count = 0 Then
                                                               'Esconder Lista Produtos
                                                               JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(DataGrid_Produtos, Visibility.Collapsed)
                                                               'Focar Combo Tabela
                                                               Combo_Tabela_Preco.Focus()
                                                           End If
                                                           DataGrid_Produtos.SetBinding(ItemsControl.ItemsSourceProperty, "Controlador_Lista_Produtos.Lista")

                                                       End Sub)
    End Sub
#End Region

#Region "Mostrar Produtos"

    Private Sub B_Mostrar_Produtos_Click() Handles B_Mostrar_Produtos.Click
        Call Mostrar_Produtos()
    End Sub

    Private Async Sub Mostrar_Produtos()
        Dim Tempo_Espera As Integer = -1

        ' The Try below catches every exception from Preparar_Dados, so the busy indicator is
        ' always removed afterwards.
        Tela_Pai.Insere_Espera_Circular()

        ' A refusal goes under its table box: table 1 missing under the first, the same table twice under the second.
        Try
            Call Preparar_Dados()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Combo_Tabela_Preco.Mensagem_Erro = ex.Message
        Catch ex As Exception
            ' Besides the duplicate-table error, any other exception raised while loading also
            ' shows under the second combo.
            Combo_Tabela_Preco2.Mensagem_Erro = ex.Message
        End Try

        Tela_Pai.Remove_Espera_Circular(Nothing)

    End Sub

    Private Sub Preparar_Dados()
        ' Order 0 means no table is chosen. The checks run in order, so with both at 0 the
        ' missing-table error wins. With 3 and 3 the equality error is raised, while 3 and 0
        ' passes.
        If Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco1 = 0 Then
            Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Tabela de Preços 1")
        ElseIf Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco1 = Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco2 Then
            Throw New Exception("As tabelas de preços selecionadas devem ser diferentes. Favor corrigir.")
        End If

        ' The product list is rebuilt from the current filter before any column is adjusted, and
        ' both table names are read from the new list controller.
        Call Tela_Pai.Controlador.Inicializa_Controlador_Lista_Produtos(Tela_Pai.Controlador.Controlador_Filtro)
        JaltaRio_Funcoes.Visibilidade.SetVisibilidade_Atual(DataGrid_Produtos, Visibility.Visible)

        TextBlock_Nome_Tabela1.Text = Tela_Pai.Controlador.Controlador_Lista_Produtos.Retorna_Nome_Tabela_Preco(Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco1)

        ' Earlier validation messages are cleared only after a successful load.
        Call Funcoes.Limpa_Mensagens_Erro(Tela_Pai)

        Dim Mostrar_Tabela2 As Visibility = Visibility.Collapsed

        ' The second table is optional, so its name is set and its three columns are shown only
        ' when Ordem_Tabela_Preco2 is nonzero.
        If Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco2 <> 0 Then
            TextBlock_Nome_Tabela2.Text = Tela_Pai.Controlador.Controlador_Lista_Produtos.Retorna_Nome_Tabela_Preco(Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco2)
            Mostrar_Tabela2 = Visibility.Visible
        End If

        Tabela_Preco2_Coluna1.Visibility = Mostrar_Tabela2
        Tabela_Preco2_Coluna2.Visibility = Mostrar_Tabela2
        Tabela_Preco2_Coluna3.Visibility = Mostrar_Tabela2

        Dim Mostrar_Codigos As Visibility = Visibility.Collapsed

        ' The barcode column and the first additional code column follow the filter flag alone.
        If Tela_Pai.Controlador.Controlador_Filtro.Mostrar_Codigos_Barras_Adicionais_Produtos Then
            Mostrar_Codigos = Visibility.Visible
        End If

        Codigo_Barras_Coluna.Visibility = Mostrar_Codigos

        Codigo_Adicional1_Coluna.Visibility = Mostrar_Codigos

        ' Additional codes 2 to 5 need both the filter flag and Habilita_Corporate. For example,
        ' with the flag on and corporate off, only the barcode and code 1 columns show.
        Codigo_Adicional2_Coluna.Visibility = If(Ambiente.Seguranca.Habilita_Corporate, Mostrar_Codigos, Visibility.Collapsed)
        Codigo_Adicional3_Coluna.Visibility = If(Ambiente.Seguranca.Habilita_Corporate, Mostrar_Codigos, Visibility.Collapsed)
        Codigo_Adicional4_Coluna.Visibility = If(Ambiente.Seguranca.Habilita_Corporate, Mostrar_Codigos, Visibility.Collapsed)
        Codigo_Adicional5_Coluna.Visibility = If(Ambiente.Seguranca.Habilita_Corporate, Mostrar_Codigos, Visibility.Collapsed)
    End Sub
#End Region

#Region "Combo_Tabela_Preco"
    Private Sub Combo_Tabela_Preco_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combo_Tabela_Preco.SelectionChanged, Combo_Tabela_Preco2.SelectionChanged
        'Retira a msg de erro se existir
        Combo_Tabela_Preco.Mensagem_Erro = ""
        Combo_Tabela_Preco2.Mensagem_Erro = ""
    End Sub
#End Region

#End Region


End Class
