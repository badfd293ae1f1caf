' Runs a panel inside the price-printing screen where price tables are added to or removed from a
' list, entries are checked or unchecked in bulk, and the choice is confirmed or dropped. The
' parent screen is found lazily through the visual tree, and every change goes through its
' Controlador: tables come in from a filtered search screen via Buscou_Tabela and leave after a
' confirmation dialog. Confirming calls Adiciona_Campos before the hide animation and hands focus
' back to the parent's add button, while backing out by button or Escape only hides the panel. On
' first load the panel moves focus into Basico and listens for mouse-up in Avancado to open
' location help.
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Imprime_Preco_Geral_Campos_Impressao

    ''' <summary>
    ''' Resolved on first read by walking up the visual tree to the nearest Tela_Imprime_Preco and
    ''' cached in _Tela_Pai; if the control is not in that tree yet the result is Nothing and the
    ''' search repeats on the next read, while the setter replaces the lookup outright.
    ''' </summary>
    Public Property Tela_Pai As Tela_Imprime_Preco

        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Imprime_Preco)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get

        Set(ByVal value As Tela_Imprime_Preco)
            _Tela_Pai = value
        End Set

    End Property
    Private _Tela_Pai As Tela_Imprime_Preco


    ''' <summary>
    ''' Value for the next Marcar_Desmarcar_Todos call; it starts True and flips after each click,
    ''' so successive clicks send True, False, True, whatever the user has checked by hand in
    ''' between.
    ''' </summary>
    Private _Marcar_Desmarcar As Boolean = True


#Region "Botões"

    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        ' Fields are added before the panel starts hiding, and the lambda passed to Ocultar_Tela
        ' is what returns focus to the parent's add button.
        Me.Tela_Pai.Controlador.Adiciona_Campos()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.UC_Geral.Button_Adicionar.Focus())

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)

    End Sub

#End Region

#Region "Grupo"

    Private Sub B_Adicionar_Tabela_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Tabela.Click

        Dim Colunas_Tabela_Busca As New ObservableCollection(Of DataGridColumn)
        Dim Colunas_Busca_Tabela_Preco As JaltaRioDataGridColuna_Texto
        Dim Colunas_Busca_Nome As JaltaRioDataGridColuna_Texto
        Dim Colunas_Busca_Tipo As JaltaRioDataGridColuna_Texto
        Dim Tela_Busca_Tabela_Preco As Tela_Busca_Basicos(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco, View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)

        Dim FE_D_Busca As New JaltaRioDataGridColuna_Texto 'Declara

        FE_D_Busca.IsReadOnly = True
        FE_D_Busca.Header = "Código"
        FE_D_Busca.Binding = New System.Windows.Data.Binding("Codigo")
        FE_D_Busca.ClipboardContentBinding = New System.Windows.Data.Binding("Codigo")
        FE_D_Busca.CanUserSort = True
        FE_D_Busca.SortMemberPath = "Codigo"
        FE_D_Busca.TextAlignment = System.Windows.TextAlignment.Left
        FE_D_Busca.Width = "80"
        Colunas_Busca_Tabela_Preco = FE_D_Busca

        FE_D_Busca = New JaltaRioDataGridColuna_Texto 'Declara

        FE_D_Busca.IsReadOnly = True
        FE_D_Busca.Header = "Nome"
        FE_D_Busca.Binding = New System.Windows.Data.Binding("Nome")
        FE_D_Busca.ClipboardContentBinding = New System.Windows.Data.Binding("Nome")
        FE_D_Busca.CanUserSort = True
        FE_D_Busca.SortMemberPath = "Nome"
        FE_D_Busca.TextAlignment = System.Windows.TextAlignment.Left
        FE_D_Busca.Width = "300"
        Colunas_Busca_Nome = FE_D_Busca

        FE_D_Busca = New JaltaRioDataGridColuna_Texto 'Declara

        FE_D_Busca.IsReadOnly = True
        FE_D_Busca.Header = "Tipo"
        ' Tipo is displayed through Converter_Nome_Tabela_Preco, while copying and sorting use the
        ' raw Tipo value.
        FE_D_Busca.Binding = New Binding With {.Path = New PropertyPath("Tipo"),
                                               .Converter = New Converter_Nome_Tabela_Preco}
        FE_D_Busca.ClipboardContentBinding = New System.Windows.Data.Binding("Tipo")
        FE_D_Busca.CanUserSort = True
        FE_D_Busca.SortMemberPath = "Tipo"
        FE_D_Busca.TextAlignment = System.Windows.TextAlignment.Left
        FE_D_Busca.Width = "100"
        Colunas_Busca_Tipo = FE_D_Busca

        ' Only the Nome and Tipo columns are handed to the search screen. Its filter keeps tables
        ' that are not inactive, belong to the logged-in employee (Ordem_Funcionario equal to the
        ' current user's Ordem), have a positive Ordem and have Remarcar_Preco set; the cast of
        ' Usuario_Atual.Instancia to Funcionarios throws if the user's instance is of another
        ' type.
        Tela_Busca_Tabela_Preco = New Tela_Busca_Basicos(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco, View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)(Me.Tela_Raiz,
                                                                      Me.Tela_em_Si,
                                                                      "Tabelas de Preços - Busca",
                                                                      Me.B_Adicionar_Tabela,
                                                                      Nothing, "",
                                                                      Nothing,
                                                                      Function(F) Not F.Inativo AndAlso F.Ordem_Funcionario = CType(S9_Ambiente.Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Ordem AndAlso F.Ordem > 0 AndAlso F.Remarcar_Preco,
                                                                      {"Nome", "Tipo", "Ordem"},
                                                                      "",
                                                                      {"Nome", "Tipo"},
                                                                      Nothing,
                                                                      Nothing,
                                                                      Me.B_Adicionar_Tabela,
                                                                      True, False, {Colunas_Busca_Nome, Colunas_Busca_Tipo})

        ' Selections come back through Buscou_Tabela; each click builds a new search screen with
        ' its own handler.
        AddHandler Tela_Busca_Tabela_Preco.Selecionou_Entidade, AddressOf Buscou_Tabela


    End Sub

    Private WithEvents _Dlg_Apagar_Tabelas As Dialogo
    Private Sub B_Apagar_Tabelas_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Tabelas.Click

        Dim Campos_Selecao_Apagar As New List(Of S9_Classes.Campos_Config_Preco_Selecao)

        ' Every selected item must be a Campos_Config_Preco_Selecao or the cast throws; the list
        ' rides along with the dialog and comes back in Parametros_Adicionais.
        Campos_Selecao_Apagar.AddRange((From A In CType(Me.Lista_Tabelas, ListBox).SelectedItems
                                   Select CType(A, S9_Classes.Campos_Config_Preco_Selecao)
                                  ) _
                           .Select(Function(A) A)
                           )

        Me._Dlg_Apagar_Tabelas = New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Remover", "Deseja realmente remover a(s) tabelas(as) selecionada(s) ?",
                              {"Sim", "Não"},
                              {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                              , "Não", Tamanhos_Dialogo_Modal.Modal_Medio, Campos_Selecao_Apagar, Me.B_Apagar_Tabelas)

    End Sub

    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Tabelas.Dialogo_Concluido

        Dim Resultado As String = ""
        Dim Resultado_Dlg As Dialogo

        ' Any button other than Não goes on to removal.
        If Dialogo.Botao_Selecionado = "Não" Then Return

        Dim Selecao As List(Of S9_Classes.Campos_Config_Preco_Selecao) = e.Parametros_Adicionais

        For Cont As Integer = 0 To Selecao.Count - 1
            ' The loop stops at the first non-empty message. Tables removed before it stay
            ' removed, and Atualiza_Listas is still called in that case.
            Resultado = Me.Tela_Pai.Controlador.Remove_Tabela(Selecao(Cont).Ordem_Tabela_Precos)

            If Resultado <> "" Then
                Me.Tela_Pai.Controlador.Atualiza_Listas()
                Resultado_Dlg = New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", Resultado)
                Exit Sub
            End If

        Next

        ' Also reached when the selection was empty, so the lists are refreshed even when nothing
        ' was removed.
        Me.Tela_Pai.Controlador.Atualiza_Listas()

    End Sub

    Public Sub Buscou_Tabela(Entidades_Selecionadas As List(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco))

        Dim Msg As String = ""
        Dim Msg_Adiciona As String = ""
        Dim Resultado As String = ""

        ' Focus returns to the add button before anything else, even when nothing was selected.
        Me.B_Adicionar_Tabela.Focus()

        If Entidades_Selecionadas.Count = 0 Then Exit Sub

        ' Unlike removal, a rejected table does not stop the loop: every table is tried and each
        ' non-empty message becomes one line. For example, three tables where only the second is
        ' rejected give a one-line warning, and the other two are added.
        For cont As Integer = 0 To Entidades_Selecionadas.Count - 1
            Msg_Adiciona = Me.Tela_Pai.Controlador.Adiciona_Tabela(Entidades_Selecionadas(cont).Ordem, Entidades_Selecionadas(cont).Nome)

            If Msg_Adiciona <> "" Then
                Msg = Msg & Msg_Adiciona & vbNewLine

            End If
        Next

        If Msg <> "" Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Msg, , , , , Tamanhos_Dialogo_Modal.Modal_Medio, , Me.B_Adicionar_Tabela)
            Exit Sub
        End If

    End Sub

    Private Sub Chk_Selecionar_Todos_Click(sender As Object, e As RoutedEventArgs) Handles B_Marcar_Desmarcar_Todos.Click
        Me.Tela_Pai.Controlador.Marcar_Desmarcar_Todos(Me._Marcar_Desmarcar)
        Me._Marcar_Desmarcar = Not Me._Marcar_Desmarcar

    End Sub

#End Region

    Private Sub UC_Imprime_Preco_Geral_Campos_Impressao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front so F2 and Escape stop here; any other key is released in Case
        ' Else and keeps routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If Me.B_Confirmar.IsEnabled Then
                    Me.B_Confirmar.Focus()
                    ' Calls the click handler directly, so F2 runs the same add-and-hide path as
                    ' the button, but only while the button is enabled.
                    Me.B_Confirmar_Click()
                End If

            Case Key.Escape
                Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Imprime_Preco_Geral_Campos_Impressao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again whenever the control re-enters the visual tree; this Static flag,
        ' kept per instance, stops the focus move and the mouse-up handler from being applied more
        ' than once.
        Static Done As Boolean
        If Done Then Return
        Done = True

        Me.Basico.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        ' Registered on the routed MouseUpEvent so releases on child elements of Avancado reach
        ' Aplica_Metodo_Click.
        Me.Avancado.AddHandler(MouseUpEvent, New RoutedEventHandler(AddressOf Aplica_Metodo_Click))

    End Sub

    Private Sub Aplica_Metodo_Click(sender As Object, e As RoutedEventArgs)

        ' Kept across calls so a new help panel is created only when none exists yet or the last
        ' one's Situacao is 1.
        Static Ajuda_Localizacao As UC_Ajuda_Localizacao

        If Not TypeOf e.OriginalSource Is FrameworkElement Then Exit Sub
        ' The release may land on any inner element of a button, so the walk up finds the nearest
        ' ContentControl and its Name decides the action.
        Dim BT_Selecionado As ContentControl = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ContentControl)(CType(e.OriginalSource, FrameworkElement), Nothing)
        If BT_Selecionado Is Nothing Then Exit Sub

        If BT_Selecionado.Name = "B_Ajuda_Localizacao" AndAlso (Ajuda_Localizacao Is Nothing OrElse Ajuda_Localizacao.Situacao = 1) Then

            Ajuda_Localizacao = New UC_Ajuda_Localizacao
            Ajuda_Localizacao.Mostrar(Me, BT_Selecionado)

        End If

    End Sub

End Class
