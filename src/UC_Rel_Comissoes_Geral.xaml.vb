' Lets the user pick the filters of a general commission report: a branch, a salesperson or
' technician, and a commissioned agent. Each is chosen through a search screen opened by clicking
' a field's lookup button. The selections are written into detail objects on the controller of the
' enclosing CommissionReportScreen, which is found by walking up the visual tree. The employee
' search is filtered by the commission type currently chosen, and changing that type clears both
' saved selections.
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Sync_Classes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes


Partial Public Class UC_Rel_Comissoes_Geral

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below stays attached when each lookup
    ''' click assigns a new search screen to this field.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Same arrangement for the client/supplier search, which is rebuilt on every click of the
    ''' agent lookup.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)


    ''' <summary>
    ''' Obtém a referência da Matriz
    ''' </summary>
    Public ReadOnly Property Tela_Pai As CommissionReportScreen
        Get
            ' Static keeps the found parent across calls. While the lookup still returns Nothing,
            ' for instance before the control sits in the visual tree, it is retried on every
            ' read.
            Static Pai As CommissionReportScreen
            If Pai Is Nothing Then
                Pai = Localiza_Visual_Parent(Of CommissionReportScreen)(Me, Nothing)
            End If
            Return Pai
        End Get
    End Property
    ''' <summary>
    ''' Abre a Tela de Pesquisa de Filiais
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Left uninitialized, so the branch search opens with a zero margin on all sides.
        Dim Margem As Thickness
        ' Branch lookup is delegated to the controller's branch detail object, seeded with the
        ' text already typed in Text_Filial as the starting query.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca",
                                                       Text_Vendedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing,
                                                       "", Nothing, Nothing, Margem, Text_Filial, False, False, Estilo_Borda_Fundo_Modulos.Movimento, Nothing,
                                                       0, True, True, True, "")

    End Sub
    ''' <summary>
    ''' Abre a Tela de Pesquisa de Vendedor ou Técnicos
    ''' </summary>
    Private Sub Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
        Dim Tecnico As Boolean = False
        Dim Vend_Tec As Boolean = False
        ' Tecnico also switches the search title between technicians and employees.
        If Tela_Pai.Controlador.Comissao_De = Ler_Codigo(Enumerador.Relatorios.Vendedor_Relatorio_Comissoes_Com_Tecnico.Tecnico) OrElse
           Tela_Pai.Controlador.Comissao_De = Ler_Codigo(Enumerador.Relatorios.Vendedor_Relatorio_Comissoes_Com_Tecnico.Tecnico_Vendedor) Then
            Tecnico = True
        End If
        ' Checked independently of the first test, so both flags can end up set. Example: with
        ' Tecnico True and Vend_Tec True, the title reads "Técnicos", but the filter enables both
        ' technicians and salespeople, since Vendedor = Not True OrElse True.
        If Tela_Pai.Controlador.Comissao_De = Ler_Codigo(Enumerador.Relatorios.Vendedor_Relatorio_Comissoes_Com_Vendedor_Tecnico.Tecnico) OrElse
           Tela_Pai.Controlador.Comissao_De = Ler_Codigo(Enumerador.Relatorios.Vendedor_Relatorio_Comissoes_Com_Vendedor_Tecnico.Vendedor_Tecnico) Then
            Vend_Tec = True
        End If

        ' A fresh search screen is built on every click. Its title follows Tecnico alone, not
        ' Vend_Tec.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios,
                                                    Tela_Funcionarios)(If(Tecnico, "Técnicos  - Busca", "Funcionários  - Busca"), {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                   "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                                   New Tela_Funcionarios_Busca_Filtro(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                                   Nothing, True, Nothing, False, Versao_Shop.Padrao, New Classe_Funcionarios(False, False),
                                                                   Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the full template is shown. Here the flag changes only
        ' when the template changes; unlike the agent search, it is not set for the initial
        ' layout.
        AddHandler _Pesquisa_Vendedores.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
            End Sub
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro

            ' The filter follows the commission type: technicians for a technician's, salespeople
            ' or technicians for a salesperson-technician's, otherwise salespeople; three records per page.
            .Todos_Vendedor_Tecnico = False
            .Tecnico = Tecnico OrElse Vend_Tec
            .Vendedor_Tecnico = False
            .Vendedor = Not Tecnico OrElse Vend_Tec
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With


        ' Opens with the text already in Text_Vendedor as the starting query, anchored to
        ' Combo_Comissao and returning to Text_Vendedor.
        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Combo_Comissao,
                                        Text_Vendedor.Text, New Thickness(10, 50, 10, 50), Text_Vendedor, False, True, True, True, True)
    End Sub
    ''' <summary>
    ''' Retorno da Tela de Pesquisa de Vendedor ou Técnicos
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                       ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        ' The flag is raised while the order, code and nickname are written and lowered
        ' afterwards, so the three values reach the detail object as one group. Ordem is the value
        ' saved for the report.
        Tela_Pai.Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
        Tela_Pai.Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
        Tela_Pai.Controlador.Detalhe_Vendedor.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' A different commission type can change which employees the search offers. So both saved
    ''' choices are reset to 0 whenever the combo selection changes, and no pick made under the
    ''' previous type stays saved.
    ''' </summary>
    Private Sub Combo_Comissao_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Comissao.SelectionChanged
        Tela_Pai.Controlador.Detalhe_Vendedor.Valor_Salvar = 0
        Tela_Pai.Controlador.Detalhe_Comissionado.Valor_Salvar = 0
    End Sub

    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        ' Custom filter panel for this search. Its save and clear buttons are hidden, which keeps
        ' their layout space, leaving the panel only for selecting.
        Dim Busca_Cli_For As New CustomerSupplierSearchFilterView()

        Busca_Cli_For.B_Gravar.Visibility = Visibility.Hidden
        Busca_Cli_For.B_Limpar.Visibility = Visibility.Hidden

        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For,
                                                Tela_Cli_For)("Clientes e Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                               Busca_Cli_For, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                               Nothing, True, Nothing, False, Versao_Shop.Padrao, New Classe_Cli_For(False, False),
                                                               Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Cli_For.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
            End Sub
        ' The template handler above covers later switches; this line sets the photo flag for the
        ' layout the screen opens with.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = If(_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        With _Pesquisa_Cli_For.Controlador.Controlador_Filtro
            ' Properties are cleared first so that only the settings below apply: commissioned
            ' agents only, and active ones only.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = True
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With
        ' The search screen is made at least as large as this control's current rendered size.
        _Pesquisa_Cli_For.MinHeight = Me.ActualHeight
        _Pesquisa_Cli_For.MinWidth = Me.ActualWidth
        ' Opens with an empty query, unlike the employee search, and returns to Text_Comissionado.
        _Pesquisa_Cli_For.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Combo_Comissao,
                                        "", New Thickness(10, 50, 1, 50), Text_Comissionado, False, True, True, True, True)
    End Sub

    Private Sub _Pesquisa_Cli_For_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                               ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa
        ' A cancelled search or one without a selection keeps the previous agent.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        ' Only the Ordem is stored; the agent's code and name are not copied into the detail
        ' object here, unlike the employee selection.
        Tela_Pai.Controlador.Detalhe_Comissionado.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

End Class
