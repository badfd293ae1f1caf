' A user control holding extra action buttons for the advanced product/service search: stock
' detail, order, detailed query and notes. Each handler reads the parent search screen through
' Tela_Pai and acts on its selected item. It then opens another screen, either as a modal through
' Exibir_Tela or docked/undocked through the parent's menu. The public Abre_ methods run the same
' handlers for outside callers. On first load the control hooks the parent's list and grid
' selection events, so the stock and order buttons follow the selected item's type.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Arvore_Logica
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Partial Public Class UC_ProdServ_Busca_Avancada_Botoes_Adicionais
    Inherits UserControl

    ''' <summary>
    ''' Cached parent screen. It stays Nothing until a lookup succeeds, so every get repeats the
    ''' search while no such ancestor is found.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' The getter searches the logical tree for the parent screen on first use. When found, it also
    ''' sets this control's DataContext to the parent's controller; the setter assigns the field
    ''' without touching DataContext. The handlers below assume the getter returns a screen.
    ''' </summary>
    Public Shadows Property Tela_Pai As Tela_Busca_ProdServ_Avancada
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Logical_Parent(Of Tela_Busca_ProdServ_Avancada)(Me)

                If _Tela_Pai IsNot Nothing Then

                    DataContext = _Tela_Pai.Controlador

                End If
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_ProdServ_Avancada)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Detalhe_Estoque_Click() Handles Detalhe_Estoque.Click

        ' Superusers skip the permission test, while other users need
        ' "ProdServ_Consulta_2_Ver_Estoque" to be true. The permission is checked before the
        ' selection, so a denied user gets the warning even with nothing selected.
        If Ambiente.Usuario_Atual.Instancia.Superusuario = False AndAlso Tela_Pai.Permissoes_Usuario.Valor_Boolean("ProdServ_Consulta_2_Ver_Estoque") = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de Estoque.",
                           Tamanho_Modal:=Tamanhos_Dialogo_Modal.Padrao_1,
                           Foco_Ao_Fechar:=Tela_Pai.B_Novo_Busca)
        ElseIf Tela_Pai.Item_Selecionado Is Nothing Then
            Exit Sub

        Else
            ' The callback finds the list container of the list box's selected item and focuses
            ' it, so keyboard focus goes back to the result list. ContainerFromItem gives Nothing
            ' when that item has no generated container, hence the check.
            Dim Tela As New ProdServStockView(Tela_Pai.Item_Selecionado.Linha_Banco_Dados, Ex_Enumeradores.Ler_Item(Of Ambiente.Estilo_Borda_Fundo_Modulos, String)(Tela_Pai.Nome_Estilo_Borda_Externa, True)) With {.Callback = Sub()
                                                                                                                                                                                                                                             Dim FirstItem = Tela_Pai.ListBox_Busca.ItemContainerGenerator.ContainerFromItem(Tela_Pai.ListBox_Busca.SelectedItem)

                                                                                                                                                                                                                                             If FirstItem IsNot Nothing Then
                                                                                                                                                                                                                                                 CType(FirstItem, ListBoxItem).Focus()
                                                                                                                                                                                                                                             End If
                                                                                                                                                                                                                                         End Sub}

            Exibir_Tela(Tela,
                        Tela_Pai.Tela_Raiz,
                        Tela_Pai.Tela_Em_Si,
                        True)

        End If
    End Sub

    Private Sub Encomenda_Click() Handles Encomenda.Click

        'Encomendas no modo offline não é permitido.
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Dialogo_Modal.Mostrar("Atenção", "Não é permitido acessar essa tela no modo offline.", Relatorio.Retorno_Foco)
            Exit Sub
        End If

        If Tela_Pai.Item_Selecionado Is Nothing Then
            Exit Sub
        End If

        ' Disabled to stop a second order screen opening. On the grade path it is re-enabled
        ' when the grid chooser window closes.
        Encomenda.IsEnabled = False

        ' Grade products pick a specific grid entry first, and that entry's code is passed on. Other
        ' types go straight to the order screen with the item's own code.
        If Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade) Then
            ' The chooser receives the Encomenda button and the grade product's own code, and
            ' reports the chosen entry through its events.
            Dim Grade_Produtos As New Tela_Busca_Produtos_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Encomenda, Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Codigo)

            ' Each selected grid entry opens the order with that entry's code rather than the
            ' grade product's code.
            AddHandler Grade_Produtos.Selecionou_Grade, Sub(Grade_Selecionada)
                                                            Conclui_Abrir_Encomenda(Grade_Selecionada.Codigo)
                                                        End Sub
            ' Closing the chooser is the only place the grade path re-enables the button.
            AddHandler Grade_Produtos.Fechou_Janela, Sub()
                                                         Encomenda.IsEnabled = True
                                                     End Sub

        Else

            Conclui_Abrir_Encomenda()

        End If

    End Sub


    ''' <summary>
    ''' An empty code means "use the selected item's code". For example, the grade path passes "123"
    ''' and the order screen queries 123, while the other path passes nothing and the query uses
    ''' Item_Selecionado's code.
    ''' </summary>
    Private Sub Conclui_Abrir_Encomenda(Optional Codigo_Prod_Serv As String = "")

        Dim Tela = New Tela_Movimento_Encomendas

        ' If the product query throws, the button is re-enabled and the message is shown, and the
        ' order screen is never configured or shown.
        Try

            Tela.Controlador_Encomendas.Consulta_Produto(If(String.IsNullOrEmpty(Codigo_Prod_Serv),
                                                            Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Codigo,
                                                            Codigo_Prod_Serv), False)

        Catch ex As Exception
            Encomenda.IsEnabled = True
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Raiz, "erro", ex.Message, Tamanho_Modal:=Tamanhos_Dialogo_Modal.Padrao_1, Foco_Ao_Fechar:=Encomenda)
            Exit Sub

        End Try


        ' The submenu item is read by property name through reflection, so the main window type
        ' must expose "SubMenu_Movimento_Encomendas_Encomendas"; otherwise GetProperty returns
        ' Nothing.
        Dim Propriedade As System.Reflection.PropertyInfo = Application.Current.MainWindow.GetType.GetProperty("SubMenu_Movimento_Encomendas_Encomendas")
        Dim Item_SubMenu = CType(Propriedade.GetValue(Application.Current.MainWindow), JaltaRioMenu_Principal_Item)

        ' The order screen is configured and shown only when the main window's type name contains
        ' "Menu_3". Otherwise the method ends after the query, and on the non-grade path Encomenda
        ' keeps the disabled state set by Encomenda_Click.
        If Application.Current.MainWindow.GetType.Name.Contains("Menu_3") Then


            Propriedade = Application.Current.MainWindow.GetType.GetProperty("Menu_Principal")
            Dim Menu_Principal As JaltaRioMenu_Principal = CType(Propriedade.GetValue(Application.Current.MainWindow), JaltaRioMenu_Principal)

            Tela.Configurar(Menu_Principal, Item_SubMenu, "Encomendas", True)

            ' The dock and undock handlers re-enable the order button only when the parent's
            ' docking state matches and an item is selected. They apply the same type "V" rule as
            ' the selection handler in Loaded.
            AddHandler Tela.Concluiu_Acoplar, Sub()
                                                  If Tela_Pai.Acoplado AndAlso Tela_Pai.Item_Selecionado IsNot Nothing Then
                                                      Encomenda.IsEnabled = Not (Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Tipo = "V")
                                                  End If
                                              End Sub
            AddHandler Tela.Concluiu_Desacoplar, Sub()
                                                     If Not Tela_Pai.Acoplado AndAlso Tela_Pai.Item_Selecionado IsNot Nothing Then
                                                         Encomenda.IsEnabled = Not (Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Tipo = "V")
                                                     End If
                                                 End Sub
            ' When the order screen closes, the parent search is docked back into its menu if it
            ' has one.
            AddHandler Tela.Concluiu_Fechar, Sub()
                                                 If Tela_Pai IsNot Nothing AndAlso Tela_Pai.Menu_Pai IsNot Nothing Then
                                                     Tela_Pai.Menu_Pai.Acoplar(Tela_Pai)
                                                 End If
                                             End Sub

            ' The order screen is always shown undocked from this path.
            Tela.Desacoplar()

        End If

    End Sub

    Private Sub Consulta_Detalhada_Click() Handles Consulta_Detalhada.Click

        If Tela_Pai.Item_Selecionado Is Nothing Then
            Exit Sub
        End If

        Dim Item As Linha_Pesquisa_Avancada_Prod_Serv = Tela_Pai.Item_Selecionado

        ' Opened as a product search on the same border and expander styles. It is filled by the
        ' code search below instead of searching on load.
        Dim Tela_Estoque As New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Produtos, False, Tela_Pai.Nome_Estilo_Borda_Externa, Tela_Pai.Nome_Estilo_Expander_Busca) With {.Buscar_Ao_Carregar_Tela = False}

        Tela_Estoque.Controlador.Pesquisar_Codigo(Item.Linha_Banco_Dados.Codigo)


        ' Without a parent menu, the new screen is shown as a modal, so the dock, maximize and
        ' minimize buttons are hidden.
        If Tela_Pai.Menu_Pai Is Nothing Then
            Tela_Estoque.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
            Tela_Estoque.Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
            Tela_Estoque.Botoes_Controle_Tela.Mostra_Minimizar = False

            ' Enter is consumed at the preview stage and focus is handed back to the screen, so
            ' the key does not reach the child that has focus.
            AddHandler Tela_Estoque.PreviewKeyDown, Sub(k As Object, ev As KeyEventArgs)

                                                        If ev.Key = Key.Return Then

                                                            ev.Handled = True
                                                            Tela_Estoque.Resgatar_Foco()

                                                        End If
                                                    End Sub

            ' The normal close is cancelled, and the screen is closed through a high-priority
            ' Fechar_Tela call that is also given this control.
            AddHandler Tela_Estoque.Botoes_Controle_Tela.Antes_Fechar, Sub(Tela As Object, e As ControleTelaEventArgs)
                                                                           e.Cancelar = True

                                                                           Call New Fechar_Tela(AddressOf Tela_Estoque.Fechar, {Me}).ExecutePrioridadeAlta()

                                                                       End Sub

            Exibir_Tela(Tela_Estoque,
                                                  Tela_Pai.Tela_Raiz,
                                                  Tela_Pai.Tela_Em_Si,
                                                  True)
        Else

            ' With a parent menu, the new screen is registered under the product/service submenu,
            ' found by name through reflection, and follows the parent's docking state.
            Dim Propriedade As System.Reflection.PropertyInfo = Application.Current.MainWindow.GetType.GetProperty("SubMenu_Cad_ProdServ")
            Dim Item_SubMenu = CType(Propriedade.GetValue(Application.Current.MainWindow), JaltaRioMenu_Principal_Item)

            ' On closing, a docked parent goes back into its menu; if there is no menu, the focus
            ' goes to its search field.
            AddHandler Tela_Estoque.Concluiu_Fechar, Sub()
                                                         If Tela_Pai.Acoplado Then
                                                             If Tela_Pai IsNot Nothing AndAlso Tela_Pai.Menu_Pai IsNot Nothing Then
                                                                 Tela_Pai.Menu_Pai.Acoplar(Tela_Pai)
                                                             Else
                                                                 Tela_Pai.Buscar.Focus()
                                                             End If
                                                         End If
                                                     End Sub

            Tela_Estoque.Configurar(Tela_Pai.Menu_Pai, Item_SubMenu, "Produtos e Serviços - Consulta 1", True)

            If Tela_Pai.Acoplado Then

                Tela_Pai.Menu_Pai.Acoplar(Tela_Estoque)

            Else

                ' Undocked, the new screen takes the parent's current size, so it opens over the
                ' same area.
                Tela_Pai.Menu_Pai.Desacoplar(Tela_Estoque, False)

                Tela_Estoque.Height = Tela_Pai.Height
                Tela_Estoque.Width = Tela_Pai.Width

            End If

        End If

    End Sub

    ''' <param name="Item">Nome do Recurso dentro do Dicionario.</param>
    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object

        ' Loads the XAML resource dictionary at the relative pack URI and returns the entry stored
        ' under the key item. The ResourceDictionary indexer gives Nothing for a missing key.
        Dim Uri As New System.Uri(url, System.UriKind.Relative)

        Dim recursos As ResourceDictionary = CType(Application.LoadComponent(Uri), ResourceDictionary)

        Dim retorno As New Object

        retorno = recursos.Item(item)

        Return retorno

    End Function

    Private Sub Observacoes_Click() Handles Observacoes.Click

        If Tela_Pai.Item_Selecionado Is Nothing Then
            Exit Sub
        End If

        Dim Tela As New UC_Prod_Serv_Observacoes(Tela_Pai.Item_Selecionado, Me)

        ' The notes screen's outer border takes the parent's border style, looked up by name in
        ' the shared Bordas_Shapes dictionary.
        Tela.Borda_Externa.Style = CType(Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Tela_Pai.Nome_Estilo_Borda_Externa), Style)

        Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 100)


    End Sub

#Region "COMPONENTE_A ABRIR_FORA DESTA BUSCA - EXECUTAR Tratamento_Itens_Adicionais"

    ''' <summary>
    ''' Entry points for code outside this search. They run the click handlers unchanged, so the
    ''' same offline, permission and selection checks apply.
    ''' </summary>
    Public Sub Abre_Detalhe_Estoque()
        Detalhe_Estoque_Click()
    End Sub

    Public Sub Abre_Encomenda()
        Encomenda_Click()
    End Sub

    Public Sub Abre_Consulta_Detalhada()
        Consulta_Detalhada_Click()
    End Sub

    Public Sub Abre_Observacoes()
        Observacoes_Click()
    End Sub

#End Region

    Private Sub UC_ProdServ_Busca_Avancada_Botoes_Adicionais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method lives per instance. Loaded can fire each time the
        ' control re-enters the visual tree, and this flag makes sure the selection handler is
        ' attached only once per control.
        Static Dummy As Boolean = False

        If Dummy Then
            Exit Sub
        Else
            Dummy = True
        End If


        ' A single handler serves both the list and the grid. Type "V" disables the stock and
        ' order buttons, and any other type enables both. With no selection, the buttons keep
        ' their previous state.
        Dim Handler = New SelectionChangedEventHandler(Sub()

                                                           If Tela_Pai.Item_Selecionado Is Nothing Then
                                                               Exit Sub
                                                           End If

                                                           Detalhe_Estoque.IsEnabled = Not (Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Tipo = "V")

                                                           Encomenda.IsEnabled = Not (Tela_Pai.Item_Selecionado.Linha_Banco_Dados.Tipo = "V")

                                                       End Sub)

        AddHandler Tela_Pai.ListBox_Busca.SelectionChanged, Handler

        ' The grid is optional on the parent screen, so it is hooked only when present.
        If Tela_Pai.DataGrid_Busca IsNot Nothing Then

            AddHandler Tela_Pai.DataGrid_Busca.SelectionChanged, Handler

        End If

    End Sub

End Class
