' Handles the magnifier clicks on the sales report's selection fields: each click opens a search
' for its field, and the chosen record is written back to the matching detail object on the parent
' screen's controller. Fabricante, Classe, SubClasse, Grupo, Familia and the three Pesq fields
' hand the work to the controller's Detalhe_* objects through Selecionar. Cliente and Comissionado
' build a local Tela_Busca_Simples over Cli_For and copy the result in a lambda. Vendedor1 and
' Vendedor2 share one WithEvents search field, and _Tipo_Tela_Aberta tells the single
' Terminou_Pesquisa handler which detail to fill. Every handler reaches the parent screen through
' Tela_Pai, which finds it lazily in the visual tree.
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes


Public Class UC_Vendas_Selecoes
    Private _Tela_Pai As Tela_Rel_Vendas
    Public Property Tela_Pai() As Tela_Rel_Vendas
        Get
            ' The parent is searched for on first use and then cached. If the search finds
            ' nothing, the field stays Nothing and the next access searches again. An explicit Set
            ' skips the tree search.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas)(Me)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Vendas)
            _Tela_Pai = value
        End Set
    End Property

#Region "Controla Busca"
    ''' <summary>
    ''' Records which vendor field opened the shared search, so
    ''' _Pesquisa_Tecnico_Vendedor_Terminou_Pesquisa knows which controller detail receives the
    ''' result.
    ''' </summary>
    Private Enum Tipo_Tela As Integer
        Vendedor1
        Vendedor2
        Comissionado
    End Enum

    ''' <summary>
    ''' Assigned just before a vendor search is created. It is read only when that search reports
    ''' back.
    ''' </summary>
    Private _Tipo_Tela_Aberta As Tipo_Tela

    ''' <summary>
    ''' Declared WithEvents so the Handles clause further down follows whatever instance is
    ''' currently assigned. Assigning a new instance detaches the handler from the old one, so only
    ''' the latest vendor search reaches the shared handler.
    ''' </summary>
    Private WithEvents _Pesquisa_Tecnico_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

    ''' <summary>
    ''' Each of the fixed-hierarchy lookups passes a field of the chain after the title:
    ''' Fabricante→Classe→SubClasse→Grupo→Familia→Cliente. The Cliente and vendor searches below
    ''' pass the following field in the same spot.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        ' The field's current text is passed as the starting search term, and Text_Fabricante
        ' itself as the control the selection belongs to.
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                           "Fabricantes - Busca",
                                                           Me.Text_Classe,
                                                           Nothing,
                                                           Me.Text_Fabricante.Text,
                                                           Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                           Me.Text_Fabricante,
                                                           False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                       "Classes - Busca",
                                                       Me.Text_SubClasse,
                                                       Nothing,
                                                       Me.Text_Classe.Text,
                                                       Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                       Me.Text_Classe,
                                                       False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                          "Subclasses - Busca",
                                                          Me.Text_Grupo,
                                                          Nothing,
                                                          Me.Text_SubClasse.Text,
                                                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                          Me.Text_SubClasse,
                                                          False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                       "Grupos - Busca",
                                                       Me.Text_Familia,
                                                       Nothing,
                                                       Me.Text_Grupo.Text,
                                                       Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                       Me.Text_Grupo,
                                                       False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                        "Famílias - Busca",
                                                       Me.Text_Cliente,
                                                       Nothing,
                                                       Me.Text_Familia.Text,
                                                       Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                       Me.Text_Familia,
                                                       False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Unlike the fixed lookups, the title comes from the controller's configurable Pesquisa1
    ''' label. Text_Pesq1 is passed both in the chain position and as the target control.
    ''' </summary>
    Private Sub Text_Pesq1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq1.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                Tela_Pai.Controlador.Pesquisa1 & " - Busca",
                                                Me.Text_Pesq1,
                                                Nothing,
                                                Me.Text_Pesq1.Text,
                                                Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                Me.Text_Pesq1,
                                                False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Same pattern as Pesq1, using the controller's Pesquisa2 label and detail.
    ''' </summary>
    Private Sub Text_Pesq2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                            Tela_Pai.Controlador.Pesquisa2 & " - Busca",
                                            Me.Text_Pesq2,
                                            Nothing,
                                            Me.Text_Pesq2.Text,
                                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                            Me.Text_Pesq2,
                                            False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Same pattern as Pesq1, using the controller's Pesquisa3 label and detail.
    ''' </summary>
    Private Sub Text_Pesq3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                            Tela_Pai.Controlador.Pesquisa3 & " - Busca",
                                            Me.Text_Pesq3,
                                            Nothing,
                                            Me.Text_Pesq3.Text,
                                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                            Me.Text_Pesq3,
                                            False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' A fresh client search is built on every click, listing three templates that the user can
        ' switch between while it is open.
        Dim ClientSearch As New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the complete template is shown. For example, switching to
        ' Busca_Media_CliFor sets Pesquisar_Fotos to False, and switching back sets it to True.
        AddHandler ClientSearch.Alterou_Template, Sub(send, Nome_Template) ClientSearch.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' The lambda above runs only when the template changes, so this line sets Pesquisar_Fotos
        ' for the layout the search opens with.
        ClientSearch.Controlador.Pesquisar_Fotos = ClientSearch.Layout_Inicial = "Busca_Completa_CliFor"

        With ClientSearch.Controlador.Controlador_Filtro
            ' The filter is cleared first, so only the flags assigned below shape this search.
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False

            .Ativo = True
            ' Of the type flags, only Tipo_Cliente is True here. The Comissionado search mirrors
            ' this with only Tipo_Comissionado set.
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            ' All four searches built in this class use 3 records per page.
            .Registros_Pagina = 3
        End With

        ' Desabilita_Buscas is set to True before the detail values are written and back to False
        ' afterwards. It returns to False even when no entity comes back, and Cancelado is not
        ' read.
        AddHandler ClientSearch.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)
                                                       Tela_Pai.Controlador.Detalhe_Cliente.Desabilita_Buscas = True

                                                       If Entidade_Selecionada IsNot Nothing Then
                                                           ' The key takes Codigo, the saved value takes Ordem,
                                                           ' and the displayed detail takes Nome.
                                                           Tela_Pai.Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
                                                           Tela_Pai.Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
                                                           Tela_Pai.Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
                                                       End If

                                                       Tela_Pai.Controlador.Detalhe_Cliente.Desabilita_Buscas = False
                                                   End Sub

        ' Text_Vendedor1 is the next field in the chain, the text already typed in Text_Cliente
        ' seeds the search, and Text_Cliente is the target.
        ClientSearch.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Vendedor1, Text_Cliente.Text, Nothing, Text_Cliente, False, True, True, True, True)
    End Sub

    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa
        ' Must be set before the search opens, because the shared handler uses it to pick
        ' Detalhe_Vendedor1.
        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor1
        _Pesquisa_Tecnico_Vendedor = Nothing

        ' A new employee search is created on each click. Its completion is handled by the
        ' Handles-bound method, not a lambda.
        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Photos follow the template as in the client search, keyed on
        ' Busca_Completa_Funcionarios. No separate line sets the initial value here, unlike the
        ' client search.
        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            ' The filter is reset, then limited to active records and to the vendor flags set
            ' below.
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False

            .Ativo = True
            .Registros_Pagina = 3
            .Vendedor = True
            .Todos_Vendedor_Tecnico = True
            .Vendedor_Tecnico = False
        End With

        ' Text_Vendedor2 follows in the chain, Text_Vendedor1's text seeds the search, and
        ' Text_Vendedor1 is the target.
        _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Vendedor2, Text_Vendedor1.Text, Nothing, Text_Vendedor1, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Identical to the Vendedor1 handler except for the enum value, the chain field
    ''' (Text_Comissionado) and the target (Text_Vendedor2).
    ''' </summary>
    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        ' Tells the shared handler to fill Detalhe_Vendedor2 when this search finishes.
        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor2
        _Pesquisa_Tecnico_Vendedor = Nothing

        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False

            .Ativo = True
            .Registros_Pagina = 3
            .Vendedor = True
            .Todos_Vendedor_Tecnico = True
            .Vendedor_Tecnico = False
        End With

        ' Text_Comissionado is the next field in the chain, and Text_Vendedor2 supplies both the
        ' initial term and the target.
        _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Comissionado, Text_Vendedor2.Text, Nothing, Text_Vendedor2, False, True, True, True, True)
    End Sub

    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        ' The title comes from the system's editable Comissionado text, so the label shown can
        ' differ from the field name.
        Dim _Busca As New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)(S9_Ambiente.Ambiente.Sistema.Texto_Editavel_Comissionado & " - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos follow the template change as in the other searches.
        AddHandler _Busca.Alterou_Template, Sub(send, Nome_Template) _Busca.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' The same filter reset and status settings as the client search, but restricted to the
        ' Comissionado type.
        With _Busca.Controlador.Controlador_Filtro
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False

            .Ativo = True
            .Tipo_Cliente = False
            .Tipo_Comissionado = True
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Registros_Pagina = 3
        End With

        ' Writes the selection into Detalhe_Comissionado with the same Desabilita_Buscas
        ' bracketing as the client lambda.
        AddHandler _Busca.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)
                                                 Tela_Pai.Controlador.Detalhe_Comissionado.Desabilita_Buscas = True

                                                 If Entidade_Selecionada IsNot Nothing Then
                                                     ' The same mapping as for clients: Codigo as key,
                                                     ' Ordem as saved value, Nome as displayed detail.
                                                     Tela_Pai.Controlador.Detalhe_Comissionado.Valor_Chave = Entidade_Selecionada.Codigo
                                                     Tela_Pai.Controlador.Detalhe_Comissionado.Valor_Salvar = Entidade_Selecionada.Ordem
                                                     Tela_Pai.Controlador.Detalhe_Comissionado.Valor_Detalhe = Entidade_Selecionada.Nome
                                                 End If

                                                 Tela_Pai.Controlador.Detalhe_Comissionado.Desabilita_Buscas = False
                                             End Sub

        ' The control in the chain position is picked at run time by Retorna_Objeto_Foco, because
        ' it depends on which Pesq fields the product configuration uses.
        _Busca.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorna_Objeto_Foco(), Text_Comissionado.Text, Nothing, Text_Comissionado, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Runs for either vendor search. _Tipo_Tela_Aberta decides whether Detalhe_Vendedor1 or
    ''' Detalhe_Vendedor2 is written. Any other enum value matches no Case, and nothing is written.
    ''' </summary>
    Private Sub _Pesquisa_Tecnico_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico_Vendedor.Terminou_Pesquisa
        Select Case _Tipo_Tela_Aberta
            Case Tipo_Tela.Vendedor1
                Tela_Pai.Controlador.Detalhe_Vendedor1.Desabilita_Buscas = True

                If Entidade_Selecionada IsNot Nothing Then
                    Tela_Pai.Controlador.Detalhe_Vendedor1.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem
                    ' Vendors show Apelido as the detail, while clients and Comissionado show
                    ' Nome.
                    Tela_Pai.Controlador.Detalhe_Vendedor1.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If

                Tela_Pai.Controlador.Detalhe_Vendedor1.Desabilita_Buscas = False
            Case Tipo_Tela.Vendedor2
                Tela_Pai.Controlador.Detalhe_Vendedor2.Desabilita_Buscas = True

                If Entidade_Selecionada IsNot Nothing Then
                    Tela_Pai.Controlador.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
                    Tela_Pai.Controlador.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
                    Tela_Pai.Controlador.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido
                End If

                Tela_Pai.Controlador.Detalhe_Vendedor2.Desabilita_Buscas = False
        End Select
        ' Clearing the WithEvents field detaches this handler from the finished search, so it
        ' reacts only to a search opened by a later click.
        _Pesquisa_Tecnico_Vendedor = Nothing
    End Sub
    ''' <summary>
    ''' The USAR_PESQUISA flags are checked in order, and the first one that is on wins, with
    ''' Text_Comissionado as the fallback. For example, with only USAR_PESQUISA2 and USAR_PESQUISA3
    ''' on, it returns Text_Pesq2. With none on, it returns Text_Comissionado.
    ''' </summary>
    Public Function Retorna_Objeto_Foco() As Control
        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA1 Then
            Return Text_Pesq1
        ElseIf S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA2 Then
            Return Text_Pesq2
        ElseIf S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Return Text_Pesq3
        Else
            Return Text_Comissionado
        End If
    End Function
End Class
