' Hosts the filter inputs of the product profitability report and opens a lookup dialog behind
' each input's magnifier button. The vendor lookup builds its own generic search window here, and
' the chosen employee comes back through Terminou_Pesquisa into the parent screen controller's
' Detalhe_Vendedor. Every other lookup is delegated to a Detalhe_* object on that same controller,
' passing the following filter field as the fourth argument in the sequence client class,
' manufacturer, class, subclass, group, family, then Pesquisa1 to Pesquisa3. All handlers reach
' the parent screen through Tela_Pai, which is located lazily in the visual tree. On load, the
' optional search fields are hidden according to the product configuration.
Imports System.Data.Entity
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Enumeradores
Imports S9_Classe_Dados.Funcoes
Imports S9_Classes
Imports S9_Controles_Ambiente
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports JaltaRio_Funcoes

Public Class UC_Rel_Lucratividade_Produto_Filtros
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Cached parent screen. It stays Nothing until Tela_Pai is first read or explicitly assigned.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Lucratividade_Produto

    Public Property Tela_Pai As Tela_Rel_Lucratividade_Produto
        Get
            ' Lazy lookup up the visual tree. If the control is not yet inside a
            ' Tela_Rel_Lucratividade_Produto, the search returns Nothing and the cache stays
            ' empty, so the next read searches again. The lupa handlers dereference Tela_Pai
            ' without a check, so they rely on the control already being placed inside that
            ' screen.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Lucratividade_Produto)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Lucratividade_Produto)
            ' Lets the owner supply the parent directly, which skips the visual-tree search
            ' entirely.
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below stays bound. Each magnifier click
    ''' replaces the instance, and the Handles binding follows the new object.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        ' A fresh search window is built on every click, offering three templates (simple, medium,
        ' complete). The parent's Ambiente shop version and a new Classe_Funcionarios instance are
        ' passed in. No state from a previous search survives, apart from what the window itself
        ' keeps elsewhere.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                          {"Busca_Simples_Funcionarios",
                                                                                                                           "Busca_Media_Funcionarios",
                                                                                                                           "Busca_Completa_Funcionarios"},
                                                                                                                          "Estilo_Expander_Busca_Movimento",
                                                                                                                          "Estilo_Borda_Externa_Movimento",
                                                                                                                          "Nome",
                                                                                                                          New Tela_Funcionarios_Busca_Filtro,
                                                                                                                          Nothing,
                                                                                                                          Nothing,
                                                                                                                          False,
                                                                                                                          False,
                                                                                                                          Nothing,
                                                                                                                          "",
                                                                                                                          "Últimos Acessados",
                                                                                                                          Nothing,
                                                                                                                          True,
                                                                                                                          Nothing,
                                                                                                                          False,
                                                                                                                          Ambiente.Versao_Shop.Versao_Padrao,
                                                                                                                          New Classe_Funcionarios(False, False),
                                                                                                                          Nothing,
                                                                                                                          Nothing,
                                                                                                                          "",
                                                                                                                          Nothing)
        ' Photo loading is tied to the template the user picks. Choosing
        ' "Busca_Completa_Funcionarios" sets Pesquisar_Fotos to True, and switching to
        ' "Busca_Media_Funcionarios" sets it back to False. The lambda is attached to the new
        ' instance only, so earlier windows keep their own handlers.
        AddHandler _Pesquisa_Vendedores.Alterou_Template,
            Sub(send, Nome_Template)
                _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

            End Sub

        ' Narrows the employee filter to salespeople. Technician and combined vendor/technician
        ' options are switched off, and only Vendedor is left True.
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False


            ' Results are paged three records at a time.
            .Registros_Pagina = 3
        End With

        ' Minimum size keeps the window from shrinking below 908 by 432 when opened.
        _Pesquisa_Vendedores.MinHeight = 432
        _Pesquisa_Vendedores.MinWidth = 908

        ' Opens the window over the parent's root and screen, seeded with whatever is already
        ' typed in Busca_Vendedor. Busca_Classe_Cliente and Busca_Vendedor are handed over
        ' alongside the text, together with a 10/60 margin and a series of Boolean options.
        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                                    Tela_Pai.Tela_Em_Si,
                                                    Busca_Classe_Cliente,
                                                    Busca_Vendedor.Text,
                                                    New Thickness(10, 60, 10, 60), Busca_Vendedor, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Runs when the vendor window closes. A cancelled search, or a confirmed search with no
    ''' entity, leaves the vendor filter untouched.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Tela_Pai.Controlador.Detalhe_Vendedor

                ' Desabilita_Buscas is True only while the three values are written and is
                ' restored to False right after, so all three assignments happen under that flag.
                ' The employee's Ordem becomes the saved value, Codigo the key, and Apelido the
                ' text shown in the field.
                .Desabilita_Buscas = True
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido
                .Desabilita_Buscas = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Client class lookup is delegated to the controller's detail object, titled "Classes de
    ''' Clientes - Busca" and seeded with the current text. Busca_Fabricante is passed as the fourth
    ''' argument and Busca_Classe_Cliente as the owning field. The trailing arguments repeat the
    ''' same pattern used by every detail lookup below.
    ''' </summary>
    Private Sub Busca_Classe_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Classe_Cliente.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Pai.Tela_Raiz,
                                                                   Tela_Pai.Tela_Em_Si,
                                                                   "Classes de Clientes - Busca",
                                                                   Busca_Fabricante,
                                                                   Nothing,
                                                                   Busca_Classe_Cliente.Text,
                                                                   Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                                   Nothing, Busca_Classe_Cliente,
                                                                   False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Manufacturer lookup, same call shape as the client class one. Busca_Classe is the fourth
    ''' argument and Busca_Fabricante is both the text source and the owning field.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Fabricante.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz,
                                                               Tela_Pai.Tela_Em_Si,
                                                               "Fabricantes - Busca",
                                                               Busca_Classe,
                                                               Nothing,
                                                               Busca_Fabricante.Text,
                                                               Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                               Nothing, Busca_Fabricante,
                                                               False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Product class lookup, passing Busca_SubClasse as the fourth argument.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz,
                                                           Tela_Pai.Tela_Em_Si,
                                                           "Classes - Busca",
                                                           Busca_SubClasse,
                                                           Nothing,
                                                           Busca_Classe.Text,
                                                           Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                           Nothing, Busca_Classe,
                                                           False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Subclass lookup, passing Busca_Grupo as the fourth argument and seeding the search with the
    ''' subclass text.
    ''' </summary>
    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz,
                                                              Tela_Pai.Tela_Em_Si,
                                                              "Subclasses - Busca",
                                                              Busca_Grupo,
                                                              Nothing,
                                                              Busca_SubClasse.Text,
                                                              Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                              Nothing, Busca_SubClasse,
                                                              False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Group lookup, passing Busca_Familia as the fourth argument.
    ''' </summary>
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz,
                                                           Tela_Pai.Tela_Em_Si,
                                                           "Grupos - Busca",
                                                           Busca_Familia,
                                                           Nothing,
                                                           Busca_Grupo.Text,
                                                           Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                           Nothing, Busca_Grupo,
                                                           False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Family lookup, passing Text_Pesquisa1 as the fourth argument, which links the fixed product
    ''' hierarchy to the configurable search fields.
    ''' </summary>
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz,
                                                            Tela_Pai.Tela_Em_Si,
                                                            "Famílias - Busca",
                                                            Text_Pesquisa1,
                                                            Nothing,
                                                            Busca_Familia.Text,
                                                            Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                            Nothing, Busca_Familia,
                                                            False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' The window title is built from the controller's Pesquisa1 label. For example, a label "Cor"
    ''' yields "Cor - Busca". Text_Pesquisa2 is passed as the fourth argument.
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz,
                                                                 Tela_Pai.Tela_Em_Si,
                                                                 Tela_Pai.Controlador.Pesquisa1 & " - Busca",
                                                                 Text_Pesquisa2,
                                                                 Nothing,
                                                                 Text_Pesquisa1.Text,
                                                                 Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                                 Nothing, Text_Pesquisa1,
                                                                 False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Same pattern for the second configurable field, titled from Pesquisa2 and passing
    ''' Text_Pesquisa3 as the fourth argument.
    ''' </summary>
    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz,
                                                              Tela_Pai.Tela_Em_Si,
                                                              Tela_Pai.Controlador.Pesquisa2 & " - Busca",
                                                              Text_Pesquisa3,
                                                              Nothing,
                                                              Text_Pesquisa2.Text,
                                                              Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                              Nothing, Text_Pesquisa2,
                                                              False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


    ''' <summary>
    ''' Last field of the sequence: Text_Pesquisa3 is passed both as the fourth argument and as the
    ''' owning field, since no further filter follows it.
    ''' </summary>
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz,
                                                              Tela_Pai.Tela_Em_Si,
                                                              Tela_Pai.Controlador.Pesquisa3 & " - Busca",
                                                              Text_Pesquisa3,
                                                              Nothing,
                                                              Text_Pesquisa3.Text,
                                                              Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                              Nothing, Text_Pesquisa3,
                                                              False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Runs on every Loaded event and only ever sets Collapsed, never Visible. A field hidden once
    ''' therefore stays hidden for this instance even if the configuration flag later becomes True.
    ''' Each optional search field is hidden as a trio: the lookup box, its description and its
    ''' detail.
    ''' </summary>
    Private Sub UC_Rel_Lucratividade_Agrupada_Filtros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The enclosing group is collapsed only when all three flags are False. With
        ' USAR_PESQUISA1 True and the other two False, the group stays visible showing just the
        ' first field. Using And instead of AndAlso makes no difference here, because the operands
        ' are plain Boolean reads.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And
           Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And
           Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

End Class
