' Code-behind for the filter panel of a multi-period sales report, where clicking the magnifier on
' a filter text box opens a lookup for that field. Most lookups go through a Detalhes_Sub_Tabela
' detail held by the parent screen's controller. Client and seller lookups instead build a
' Tela_Busca_Simples window on each click and get the chosen record back through its
' Terminou_Pesquisa event, which writes it into the matching controller detail. Every lookup
' receives the next text box in a fixed chain: fabricante, classe, subclasse, grupo, família,
' pesquisas 1 to 3, cliente, classe de cliente, vendedor 1, vendedor 2, comissionado, cidade. All
' handlers need Tela_Pai to resolve to the parent report screen.
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Funcoes

Public Class UC_Vendas_Varios_Periodos_Selecoes

#Region "Buscas"
    ''' <summary>
    ''' Replaced by a new instance on every magnifier click of the client box; being WithEvents,
    ''' reassigning the field moves the Handles binding of _Pesquisa_Cliente_Terminou_Pesquisa to
    ''' that new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Each seller has its own search field, so each completion handler writes only to its own
    ''' controller detail (Detalhe_Vendedor1 or Detalhe_Vendedor2).
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedor1 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Vendedor2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
#End Region

#Region "Propriedades Gerais"
    ''' <summary>
    ''' Cache for the parent screen, filled either by the setter or on the first read of Tela_Pai.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Vendas_Varios_Periodos
    Public Property Tela_Pai As Tela_Rel_Vendas_Varios_Periodos
        Get
            ' While the cache is Nothing, each read walks up the visual tree from this control to
            ' the first Tela_Rel_Vendas_Varios_Periodos ancestor, so a panel not yet placed in the
            ' tree is resolved on a later read. After a value is stored, the walk is skipped.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas_Varios_Periodos)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Vendas_Varios_Periodos)
            ' Lets the parent assign itself directly, which bypasses the visual-tree search.
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Eventos Comuns"

#End Region

#Region " Estoque "

    ''' <summary>
    ''' The controller's detail is cast to its concrete Detalhes_Sub_Tabela of Fabricantes; if it
    ''' holds another type, CType throws InvalidCastException. The current text is the starting
    ''' search value, Text_Classe is the next box in the chain, and Text_Fabricante is the box being
    ''' filled.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Fabricante, Detalhes_Sub_Tabela(Of Fabricantes, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Text_Classe, Nothing, Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Fabricante, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Same call pattern as the fabricante lookup, with Text_SubClasse as the next box and
    ''' Text_Classe as the target.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Classe, Detalhes_Sub_Tabela(Of Classes, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Text_SubClasse, Nothing, Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Classe, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Subclasses lookup; hands on to Text_Grupo.
    ''' </summary>
    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_SubClasse.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_SubClasse, Detalhes_Sub_Tabela(Of Subclasses, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Text_Grupo, Nothing, Text_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_SubClasse, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Grupos lookup; hands on to Text_Familia.
    ''' </summary>
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Grupos, Detalhes_Sub_Tabela(Of Grupos, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Text_Familia, Nothing, Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Grupo, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Família is the last product field, so its next box is Text_Pesq1, which links the product
    ''' chain to the survey fields.
    ''' </summary>
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Familia, Detalhes_Sub_Tabela(Of Familias, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Pesq1, Nothing, Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Familia, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub


#End Region

#Region " Pesquisas "

    ''' <summary>
    ''' The window title is built from the controller's Pesquisa1 text, so the label follows
    ''' whatever name is configured there. For example, a value of "Região" gives "Região - Busca".
    ''' </summary>
    Private Sub Text_Pesq1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq1.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Pesquisa1, Detalhes_Sub_Tabela(Of Pesquisa1, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Text_Pesq2, Nothing, Text_Pesq1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Pesq1, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Same as Pesq1, using Pesquisa2 for the title and Text_Pesq3 as the next box.
    ''' </summary>
    Private Sub Text_Pesq2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq2.Clicou_Lupa
        CType(Tela_Pai.Controlador.Detalhe_Pesquisa2, Detalhes_Sub_Tabela(Of Pesquisa2, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Text_Pesq3, Nothing, Text_Pesq2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Pesq2, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesq3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesq3.Clicou_Lupa
        ' Pesq3 hands on to Text_Cliente, crossing from the survey fields into the client and
        ' seller block.
        CType(Tela_Pai.Controlador.Detalhe_Pesquisa3, Detalhes_Sub_Tabela(Of Pesquisa3, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Text_Cliente, Nothing, Text_Pesq3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Pesq3, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region 'Pesquisas

#Region " Vendedor / Cliente "

    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' A new search window is built on every click, replacing the previous one in the
        ' WithEvents field. The array lists the three template names that the Alterou_Template
        ' handler below tests against.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, String.Empty, "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Photo search is switched on only when the user picks "Busca_Completa_CliFor"; choosing
        ' the simple or medium template sets it back to False.
        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        ' Opened over the parent's root and own screen, seeded with the box's current text, with
        ' Text_Classe_Cliente as the next box. The selection arrives later in
        ' _Pesquisa_Cliente_Terminou_Pesquisa.
        _Pesquisa_Cli_For.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Classe_Cliente, Text_Cliente.Text, Nothing, Text_Cliente, False, True, True, True, True)
    End Sub

    Private Sub Text_Classe_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa
        ' The client-class detail is typed on Cli_For_Classes and hands on to Text_Vendedor1.
        CType(Tela_Pai.Controlador.Detalhe_Classe_Cliente, Detalhes_Sub_Tabela(Of Cli_For_Classes, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes de Clientes - Busca", Text_Vendedor1, Nothing, Text_Classe_Cliente.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Classe_Cliente, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa
        ' Same construction as the client search but for Funcionarios, with the seller filter view
        ' and the three Funcionarios templates.
        _Pesquisa_Vendedor1 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, String.Empty, "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' As with clients, photo search is on only for the "Busca_Completa_Funcionarios" template.
        AddHandler _Pesquisa_Vendedor1.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Vendedor1.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
        ' Unlike the client search, this one passes an explicit Thickness of 30 horizontally and
        ' 25 vertically, and hands on to Text_Vendedor2.
        _Pesquisa_Vendedor1.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Vendedor2, Text_Vendedor1.Text, New Thickness(30, 25, 30, 25), Me.Text_Vendedor1, False, True, True, True, True)
        ' Called right after the search opens; the client lookup does not make this call.
        Text_Vendedor1.Reseta_7_Segundos()
    End Sub

    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        _Pesquisa_Vendedor2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, String.Empty, "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Vendedor2.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Vendedor2.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
        ' Mirrors the seller 1 search; the next box is Text_Comissionado.
        _Pesquisa_Vendedor2.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Comissionado, Text_Vendedor2.Text, New Thickness(30, 25, 30, 25), Me.Text_Vendedor2, False, True, True, True, True)
        Text_Vendedor2.Reseta_7_Segundos()
    End Sub

    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        ' The title comes from the system's editable label for this role, and the detail is typed
        ' on Cli_For, not Funcionarios. Its next box, Text_Cidade, ends the chain in this panel.
        CType(Tela_Pai.Controlador.Detalhe_Comissionado, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Sistema.Texto_Editavel_Comissionado & " - Busca", Text_Cidade, Nothing, Text_Comissionado.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Comissionado, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub _Pesquisa_Vendedor1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor1.Terminou_Pesquisa
        ' Exits on cancel or on an empty selection, leaving Detalhe_Vendedor1 as it was. Or
        ' evaluates both operands, which is harmless here since neither has side effects.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        ' The three value writes are bracketed by Desabilita_Buscas set to True and then to False;
        ' if any write throws, the flag stays True.
        CType(Tela_Pai.Controlador.Detalhe_Vendedor1, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = True
        ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Apelido to Valor_Detalhe. Sellers
        ' are shown by Apelido, whereas the client handler uses Nome.
        CType(Tela_Pai.Controlador.Detalhe_Vendedor1, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Salvar = Entidade_Selecionada.Ordem
        CType(Tela_Pai.Controlador.Detalhe_Vendedor1, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Chave = Entidade_Selecionada.Codigo
        CType(Tela_Pai.Controlador.Detalhe_Vendedor1, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Detalhe = Entidade_Selecionada.Apelido
        CType(Tela_Pai.Controlador.Detalhe_Vendedor1, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = False
    End Sub

    Private Sub _Pesquisa_Vendedor2_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor2.Terminou_Pesquisa
        ' Same guard and write sequence as seller 1, but aimed at Detalhe_Vendedor2.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        CType(Tela_Pai.Controlador.Detalhe_Vendedor2, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = True
        CType(Tela_Pai.Controlador.Detalhe_Vendedor2, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Salvar = Entidade_Selecionada.Ordem
        CType(Tela_Pai.Controlador.Detalhe_Vendedor2, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Chave = Entidade_Selecionada.Codigo
        CType(Tela_Pai.Controlador.Detalhe_Vendedor2, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Valor_Detalhe = Entidade_Selecionada.Apelido
        CType(Tela_Pai.Controlador.Detalhe_Vendedor2, Detalhes_Sub_Tabela(Of Funcionarios, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = False
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa
        ' Same effect as the seller handlers' single guard: nothing changes on cancel or when no
        ' entity was returned.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub
            CType(Tela_Pai.Controlador.Detalhe_Cliente, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = True
            CType(Tela_Pai.Controlador.Detalhe_Cliente, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Salvar = Entidade_Selecionada.Ordem
            CType(Tela_Pai.Controlador.Detalhe_Cliente, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Chave = Entidade_Selecionada.Codigo
            ' Clients are displayed by Nome, not by Apelido as the sellers are.
            CType(Tela_Pai.Controlador.Detalhe_Cliente, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Detalhe = Entidade_Selecionada.Nome
            CType(Tela_Pai.Controlador.Detalhe_Cliente, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Desabilita_Buscas = False
        End If
    End Sub

#End Region

End Class
