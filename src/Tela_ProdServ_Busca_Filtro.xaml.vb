' Code-behind for a filter panel inside the product/service search screen. It finds that enclosing
' search screen lazily through the visual tree, caches it, and the first time it finds it, it
' binds itself to that screen's controller. Every handler then goes through Tela_Pai to the
' controller's Controlador_Filtro, which does the actual saving and clearing and opens the
' per-category lookup dialogs. Two menu events push pending input into the bindings: closing the
' basic-fields submenu commits typed lookup text, and hiding the date menu refreshes the
' registration date. Handlers assume the panel already sits inside such a search screen when the
' user clicks.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Sync_Classes
Imports System.Windows

Public Class Tela_ProdServ_Busca_Filtro

    ''' <summary>
    ''' Cached parent search screen; stays Nothing until a visual-tree lookup succeeds, so the
    ''' search is repeated on each access until then.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' The getter's search doubles as late initialisation of DataContext, so XAML bindings in this
    ''' panel only resolve once Tela_Pai has been read at least once with the panel attached to the
    ''' tree.
    ''' </summary>
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
        Get
            ' Searches only while the cache is empty, so a parent that has been found is never
            ' looked up again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(
                               Of Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ))(Me)
                ' When no ancestor of this exact generic type exists, Nothing is returned and
                ' DataContext is left as it was.
                If _Tela_Pai IsNot Nothing Then
                    ' Runs only on the successful lookup, not in the setter, so assigning Tela_Pai
                    ' directly does not rebind DataContext to the controller.
                    DataContext = _Tela_Pai.Controlador
                End If
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ))
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the filter list through the filter controller; any exception becomes a medium modal
    ''' error dialog showing the exception message, with focus returned to the save button.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Try
            Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si,
                           "Erro",
                           "Houve o erro abaixo ao gravar." & vbNewLine & vbNewLine & ex.Message,
                           botao1_Text:="Ok", Tamanho:=Tamanhos_Dialogo_Modal.Medio, Foco:=B_Gravar)

        End Try

    End Sub


    ''' <summary>
    ''' Delegates entirely to the filter controller with no error handling here, so an exception
    ''' from Limpar_Propriedades propagates out of the click event.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        'Limpar as propriedades
        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub


    ''' <summary>
    ''' Each lookup handler follows one pattern: open the category's selection dialog, seeded with
    ''' whatever is typed in the matching box, sized relative to the parent's Buscar control with
    ''' 200 horizontal and 70 vertical margins, and with Buscar as the return control.
    ''' </summary>
    Private Sub Classes_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Classe_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Classes.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Classes - Busca", _
                                                                            Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Classe_Busca.Text,
                                                                            margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                            Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Same lookup pattern for manufacturers, with the manufacturer box text as the initial search.
    ''' </summary>
    Private Sub Fabricante_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Fabricante_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Fabricantes.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Fabricantes - Busca", _
                                                                               Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Fabricante_Busca.Text,
                                                                               margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                               Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Same lookup pattern for subclasses; the subclass box text becomes the initial search.
    ''' </summary>
    Private Sub SubClasses_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles SubClasse_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_SubClasses.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Subclasses - Busca", _
                                                                              Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=SubClasse_Busca.Text,
                                                                              margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                              Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Same lookup pattern for groups, seeded from the group box.
    ''' </summary>
    Private Sub Grupo_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Grupos - Busca", _
                                                                          Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Grupo_Busca.Text,
                                                                          margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                          Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Same lookup pattern for families, seeded from the family box.
    ''' </summary>
    Private Sub Familia_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Familia_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Familias.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Famílias - Busca", _
                                                                            Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Familia_Busca.Text,
                                                                            margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                            Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Same lookup pattern for the sales unit, seeded from the sales-unit box.
    ''' </summary>
    Private Sub Unidade_Venda_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Unidade_Venda_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Unidade_Venda.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:="Unidade de Venda - Busca", _
                                                                                  Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Unidade_Venda_Busca.Text,
                                                                                  margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                                  Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub


    ''' <summary>
    ''' The dialog title comes from configuration rather than a fixed string: if PESQUISA_1 were
    ''' "Cor", the title would read "Cor - Busca".
    ''' </summary>
    Private Sub Extra1_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Extra1_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:=Tela_Pai.Controlador.Configuracao.PESQUISA_1 & " - Busca", _
                                                                             Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Extra1_Busca.Text,
                                                                             margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                             Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub


    ''' <summary>
    ''' Second configurable lookup; its title is built from PESQUISA_2 the same way.
    ''' </summary>
    Private Sub Extra2_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Extra2_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:=Tela_Pai.Controlador.Configuracao.PESQUISA_2 & " - Busca", _
                                                                             Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Extra2_Busca.Text,
                                                                             margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                             Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Third configurable lookup; its title is built from PESQUISA_3.
    ''' </summary>
    Private Sub Extra3_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Extra3_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, titulo_form_de_busca:=Tela_Pai.Controlador.Configuracao.PESQUISA_3 & " - Busca", _
                                                                             Controle_Retorno:=Tela_Pai.Buscar, Texto_Busca_Inicial:=Extra3_Busca.Text,
                                                                             margem_form_de_busca:=New Thickness(200, 70, 200, 70), controle_ref_tamanho:=Tela_Pai.Buscar,
                                                                             Estilo_Borda_Fundo_Modulo:=Tela_Pai.Estilo_Borda_Fundo_Modulo)
    End Sub

    ''' <summary>
    ''' Closing the basic submenu forces the current text of six lookup boxes into their bound
    ''' sources, so values typed but not yet committed reach the controller; each box is expected to
    ''' have a Text binding.
    ''' </summary>
    Private Sub M_Classe_SubClasse_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Basicos.SubmenuClosed

        ' Grupo, Familia and Unidade_Venda boxes are not pushed here, so their values reach the
        ' source only through their own binding triggers.
        Classe_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        SubClasse_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        Fabricante_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        Extra1_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        Extra2_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
        Extra3_Busca.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty).UpdateSource()
    End Sub

    ''' <summary>
    ''' Reacts only to the transition to hidden: NewValue is the boxed new visibility, and True
    ''' exits immediately.
    ''' </summary>
    Private Sub MenuItem_Data_Cadastro_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles MenuItem_Data_Cadastro.IsVisibleChanged
        'O PARAMETRO CHILD VISOBLE É ALTERADO AQUI PRIMEIRO E PELO CONTRATO DE DIRECAO
        'DOS BINDINGS DA DATA APENAS ATUALIZA QUANDO É CHAMADO O UPDATE SOURCE, EXATAMENTE
        'QUANDO OCULTA O MENU TAMBEM, E ESSA DATA NÃO PODE SER ATUALIZDADA QUANDO O MENU
        'ESTA TENDO SUA VISIBILIDADE TRAVADA, PORÉM SE O COMBO DE OPCOES DE DATA JA FOI
        'ABERTO O TRAVAMENTO DE VISIBILIDADE SUSPENDE E O CONTROLE DA OCULTACAO PASSA A
        'SER FEITO PELO LOST FOCUS, ASSIM ATUALIZA A DATA QUANDO SAI DO FOCO DA DATA
        'O QUE PODE MELHORAR A EXECUCAO É TRAVAR O MENU SO APOS A PRIMEIRA ABERTURA DE COMBO DA DATA

        If CBool(e.NewValue) = True Then Exit Sub

        'Atualizar a data pois o menu está sendo ocultado, a opÇão do combo data_cadastro é 0, então limpar a data nao é preciso
        Data_Cadastro.Atualiza_Data()

    End Sub

    ''' <summary>
    ''' Holds the current help popup so repeated clicks can tell whether one is already showing.
    ''' </summary>
    Private eif As Ajuda_Tipo_de_Filtro
    Private Sub B_Ajuda_Filtro_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filtro.Click
        ' A new popup is created only when none exists yet or the previous one has closed;
        ' clicking while it is open does nothing, so at most one help popup is shown at a time.
        If eif Is Nothing OrElse eif.Situacao = JaltaRioPopup_Situacao.Fechado Then 'Se eif = nothing e o componente ainda não foi instanciado, instanciar
            eif = New Ajuda_Tipo_de_Filtro
            ' The popup is shown relative to this panel and anchored to the help button.
            eif.Mostrar(Me, B_Ajuda_Filtro)
        End If
    End Sub


End Class
