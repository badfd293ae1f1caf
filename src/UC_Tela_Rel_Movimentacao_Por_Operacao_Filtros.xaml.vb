' Provides the filter panel of the movement-by-operation report: each lookup button opens a search
' and stores the chosen record in the parent screen's controller. The parent screen is found once
' through the visual tree and cached, and every handler reads its controller, root and content
' elements. The client lookup builds its own simple-search window and copies the picked client's
' code, name and order when the search ends. The other lookups delegate to the controller's detail
' objects. Each passes the next filter field in the chain Classe de Cliente, Fabricante, Classe,
' SubClasse, Grupo, Família, Pesquisa 1, 2 and 3.
Imports System.Windows
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class UC_Tela_Rel_Movimentacao_Por_Operacao_Filtros

   ''' <summary>
   ''' Cached parent screen, filled either by the setter or on the first read of Tela_Pai.
   ''' </summary>
   Private _Tela_Pai As Tela_Rel_Movimentacao_Por_Operacao

   ''' <summary>
   ''' Janela pai onde o elemento se encontra. Se nao for preenchido, a janela pai é localizada na árvore visual (importante para a busca de informações no BD)
   ''' </summary>
   Public Property Tela_Pai As Tela_Rel_Movimentacao_Por_Operacao
      Get
         ' The visual-tree search runs only while the cache is empty. If no ancestor of the report
         ' screen type exists, the getter keeps returning Nothing and every lookup handler below
         ' fails on its first use of Tela_Pai.
         If _Tela_Pai Is Nothing Then
            _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Movimentacao_Por_Operacao)(Me, Nothing)
         End If
         Return _Tela_Pai
      End Get
      Set(value As Tela_Rel_Movimentacao_Por_Operacao)
         _Tela_Pai = value
      End Set
   End Property

#Region "Eventos dos objetos de tela"

#Region "Cliente"

   ''' <summary>
   ''' Declared WithEvents so the Handles clause of _Pesquisa_Cliente_Terminou_Pesquisa follows
   ''' whichever instance is stored here. Each click of the client lookup replaces it with a fresh
   ''' search window.
   ''' </summary>
   Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)
   ''' <summary>
   ''' Builds a new client search on every click, configures its filter, then opens it anchored to
   ''' Busca_Cli_For with the field's current text as the initial search term.
   ''' </summary>
   Private Sub Busca_Cli_For_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Cli_For.Clicou_Lupa
      '......Iniciando uma nova busca simples
      _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Shop, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
      ' Photos are searched only while the full template "Busca_Completa_CliFor" is shown.
      ' Switching to the simple or medium template turns the photo search off again.
      AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
      ' Applies the same rule to the layout the window starts in, because Alterou_Template only
      ' covers later template changes.
      _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

      '......Configurando os tipos de pessoa q serão exibidos
      With _Pesquisa_Cliente.Controlador.Controlador_Filtro
         ' Properties are cleared before the flags below are set, so only the values assigned here
         ' define the filter.
         .Limpar_Propriedades()
         ' Of the six person types, only clients are enabled.
         .Tipo_Cliente = True
         .Tipo_Comissionado = False
         .Tipo_Outros = False
         .Tipo_Revendedor = False
         .Tipo_Fornecedor = False
         .Tipo_Funcionario = False
         .Todos_Ativo_Inativo = False
         .Ativo = True
         ' Three records per page.
         .Registros_Pagina = 3
      End With

      '......Abrindo a seleçao
      _Pesquisa_Cliente.Opacity = 0
      ' Busca_Classe_Cliente is handed to the search here, the same position where the other
      ' lookups pass the next field of the chain.
      _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Classe_Cliente, Busca_Cli_For.Text, New Thickness(10, 10, 10, 10), Busca_Cli_For, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
      ' Shows the search after it has been opened on the parent screen's root and content
      ' elements, following Abrir_Selecao.
      _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
   End Sub
   ''' <summary>
   ''' Runs when the client search closes. It writes to the controller only when the search was not
   ''' cancelled and a record was chosen.
   ''' </summary>
   Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
      If Entidade_Selecionada Is Nothing Then Exit Sub
      If Cancelado Then Exit Sub

      '...Convertendo para um Cli_For
      With CType(Entidade_Selecionada, Cli_For)
         ' The key holds the client code, the detail holds the name shown to the user, and the
         ' saved value holds Ordem.
         Tela_Pai.Controlador.Detalhe_Cliente.Valor_Chave = .Codigo
         Tela_Pai.Controlador.Detalhe_Cliente.Valor_Detalhe = .Nome
         Tela_Pai.Controlador.Detalhe_Cliente.Valor_Salvar = .Ordem
      End With
   End Sub

#End Region

#Region "Classes de Cliente"

   ''' <summary>
   ''' Unlike the client lookup, this search is run by the controller's Detalhe_Classe_Cliente,
   ''' which keeps the chosen class. Text_Fabricante is passed as the next field of the chain.
   ''' </summary>
   Private Sub Busca_Classe_Cliente_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe_Cliente.Clicou_Lupa
      '......Buscando a Classe de Cliente
      Tela_Pai.Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Pai.Tela_Raiz,
                                                             Tela_Pai.Tela_Em_Si,
                                                             "Classes de Cliente - Busca",
                                                             Text_Fabricante,
                                                             Nothing,
                                                             Busca_Classe_Cliente.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                             Busca_Classe_Cliente,
                                                             False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Fabricantes"

   ''' <summary>
   ''' Manufacturer lookup through Detalhe_Fabricante, seeded with Text_Fabricante's text.
   ''' Text_Classe follows it in the chain.
   ''' </summary>
   Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa
      '......Buscando o Fabricante
      Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz,
                                                         Tela_Pai.Tela_Em_Si,
                                                         "Fabricantes - Busca",
                                                         Text_Classe,
                                                         Nothing,
                                                         Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                         Text_Fabricante,
                                                         False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Classes"

   ''' <summary>
   ''' Class lookup through Detalhe_Classe. Text_SubClasse follows it in the chain.
   ''' </summary>
   Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
      '......Buscando a Classe
      Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz,
                                                     Tela_Pai.Tela_Em_Si,
                                                     "Classes - Busca",
                                                     Text_SubClasse,
                                                     Nothing,
                                                     Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                     Text_Classe,
                                                     False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "SubClasses"

   ''' <summary>
   ''' Subclass lookup through Detalhe_SubClasse. Text_Grupo follows it in the chain.
   ''' </summary>
   Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
      '......Buscando a SubClasse
      Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_Em_Si,
                                                        "Subclasses - Busca",
                                                        Text_Grupo,
                                                        Nothing,
                                                        Text_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                        Text_SubClasse,
                                                        False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Grupos"

   ''' <summary>
   ''' Group lookup through Detalhe_Grupos. Text_Familia follows it in the chain.
   ''' </summary>
   Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
      '......Buscando o Grupo
      Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz,
                                                     Tela_Pai.Tela_Em_Si,
                                                     "Grupos - Busca",
                                                     Text_Familia,
                                                     Nothing,
                                                     Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                     Text_Grupo,
                                                     False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Familias"

   ''' <summary>
   ''' Family lookup through Detalhe_Familia. Text_Pesquisa1 follows it in the chain.
   ''' </summary>
   Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
      '......Buscando a Família
      Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz,
                                                      Tela_Pai.Tela_Em_Si,
                                                      "Famílias - Busca",
                                                      Text_Pesquisa1,
                                                      Nothing,
                                                      Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                      Text_Familia,
                                                      False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Pesquisa 1"

   ''' <summary>
   ''' The window title comes from the controller's Pesquisa1 label, so a label of "Cor" gives "Cor
   ''' - Busca". Text_Pesquisa2 follows it in the chain.
   ''' </summary>
   Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
      '......Buscando a Pesquisa_1
      Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_Em_Si,
                                                        Tela_Pai.Controlador.Pesquisa1 & " - Busca",
                                                        Text_Pesquisa2,
                                                        Nothing,
                                                        Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                        Text_Pesquisa1,
                                                        False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Pesquisa 2"

   ''' <summary>
   ''' Same as Pesquisa 1, using the Pesquisa2 label and Detalhe_Pesquisa2. Text_Pesquisa3 follows
   ''' it in the chain.
   ''' </summary>
   Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
      '......Buscando a Pesquisa_2
      Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_Em_Si,
                                                        Tela_Pai.Controlador.Pesquisa2 & " - Busca",
                                                        Text_Pesquisa3,
                                                        Nothing,
                                                        Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                        Text_Pesquisa2,
                                                        False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#Region "Pesquisa 3"

   ''' <summary>
   ''' Last lookup of the chain. Text_Pesquisa3 is passed both as the following field and as the
   ''' anchor, since no field comes after it. The title uses the Pesquisa3 label.
   ''' </summary>
   Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
      '......Buscando a Pesquisa_3
      Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz,
                                                        Tela_Pai.Tela_Em_Si,
                                                        Tela_Pai.Controlador.Pesquisa3 & " - Busca",
                                                        Text_Pesquisa3,
                                                        Nothing,
                                                        Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                        Text_Pesquisa3,
                                                        False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
   End Sub

#End Region

#End Region
End Class
