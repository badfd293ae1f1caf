' WPF code-behind for the filter panel of a maintenance service-order search screen. It finds the
' enclosing search screen in the visual tree and forwards the save and clear buttons to that
' screen's filter controller. It also runs two nested lookups, one for a technician among
' employees and one for a customer among customers and suppliers. Each lookup is built when its
' magnifier is clicked, given preset filter flags, opened over its search box, and its
' Terminou_Pesquisa handler copies the chosen record into the parent filter. Tab on either menu
' item pushes the typed text to its binding and returns focus to the parent's search box.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes.Funcoes_Tela

Public Class MovimentoOrdemServicoManutencaoFiltroControl
    ''' <summary>
    ''' Reassigned on every magnifier click; because it is WithEvents, the Handles clause below
    ''' follows whichever instance is current.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Vendedor1 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Cache for the enclosing search screen, filled lazily by Tela_Pai.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento, Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao)
    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento, Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao)
        Get
            ' The lookup runs only while the cache is Nothing, so if no ancestor is found yet the
            ' next access searches the visual tree again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento, Classe_Saida_Tela_Ordem_Servico_Manutencao, Tela_Movimento_Ordem_Servico_Manutencao))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#Region " Botões "

    ''' <summary>
    ''' Both buttons act on the parent's filter controller, so they depend on this control being
    ''' hosted inside that search screen.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

#End Region

#Region " Detalhe Tecnico "

    Private Sub Detalhe_Tecnico_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Tecnico_Filtro.Clicou_Lupa
        ' A fresh search screen is built on each click, replacing the previous one and its
        ' WithEvents subscription.
        _Pesquisa_Vendedor1 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' The filter is reset to defaults first, then narrowed so that only the technician flag is
        ' on.
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Limpar_Propriedades()
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Vendedor = False
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Vendedor_Tecnico = False
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Todos_Vendedor_Tecnico = False
        _Pesquisa_Vendedor1.Controlador.Controlador_Filtro.Tecnico = True

        ' Photos are searched only while the full template is selected, e.g. switching to
        ' "Busca_Media_Funcionarios" sets Pesquisar_Fotos to False.
        AddHandler _Pesquisa_Vendedor1.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Vendedor1.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        ' The lookup opens anchored to the technician box, with the box's current text as the
        ' starting search term and a 30/25 margin.
        _Pesquisa_Vendedor1.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Tecnico_Filtro, Busca_Tecnico_Filtro.Text, New Thickness(30, 25, 30, 25), Busca_Tecnico_Filtro, False, True, True, True, True)
        Busca_Tecnico_Filtro.Reseta_7_Segundos()
    End Sub

    Private Sub _Pesquisa_Vendedor1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor1.Terminou_Pesquisa
        ' A cancelled search or an empty selection leaves the parent filter unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' Desabilita_Buscas is True while the three values are written and set back to False
        ' afterwards.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = True

        ' For a technician, Ordem becomes the saved value, Codigo the key and Apelido the
        ' displayed text.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Tecnico.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Tecnico.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Tecnico.Valor_Detalhe = Entidade_Selecionada.Apelido

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = False
    End Sub

    Private Sub MenuItem_Key_Down(sender As Object, e As KeyEventArgs) Handles MenuItem_Tecnico.KeyDown
        Select Case e.Key
            Case Key.Tab
                ' Marking Tab handled suppresses the default focus move, so the code below
                ' controls where focus goes.
                e.Handled = True

                ' The text is pushed to its source explicitly before focus is moved by code.
                Busca_Tecnico_Filtro.GetBindingExpression(TextBox.TextProperty).UpdateSource()

                Tela_Pai.Setar_Foco_Buscar()
        End Select

        ' Runs for every key, not only Tab.
        Tela_Pai.Buscar.Reseta_7_Segundos()
    End Sub

#End Region

#Region " Detalhe Cliente "

    Private Sub MenuItem_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles MenuItem_Cliente.KeyDown
        Select Case e.Key
            Case Key.Tab
                e.Handled = True

                Busca_Cliente_Filtro.GetBindingExpression(TextBox.TextProperty).UpdateSource()

                Tela_Pai.Setar_Foco_Buscar()
        End Select

        Tela_Pai.Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub Busca_Cliente_Filtro_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Cliente_Filtro.Clicou_Lupa

        ' Kept in a local so its buttons can be hidden below before the lookup opens.
        Dim Tela_Cliente_Fornecedor As New CustomerSupplierSearchFilterView

        _Tela_Busca_Cliente_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Tela_Cliente_Fornecedor, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Cli_For(True, False), Nothing, Nothing, "", Nothing)

        AddHandler _Tela_Busca_Cliente_Fornecedor.Alterou_Template, Sub(send, Nome_Template) _Tela_Busca_Cliente_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        ' The handler above only reacts to later template changes, so the initial layout sets
        ' Pesquisar_Fotos here.
        _Tela_Busca_Cliente_Fornecedor.Controlador.Pesquisar_Fotos = _Tela_Busca_Cliente_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        ' On the Play_FechaFlash screen type, the lookup's own save and clear buttons are hidden.
        If Tela_Pai.Controlador.Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Play_FechaFlash Then
            Tela_Cliente_Fornecedor.B_Gravar.Visibility = Visibility.Collapsed
            Tela_Cliente_Fornecedor.B_Limpar.Visibility = Visibility.Collapsed
        End If

        ' This replaces the controller's filter object, so the Tipo_ flags below must come after
        ' it or they would be set on the discarded object.
        Prepara_Filtros_Cli_For()

        ' Restricts the lookup to customers: every other party type is turned off.
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Fornecedor = False
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente = True
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Outros = False

        ' Same opening as the technician lookup, but with a uniform margin of 10.
        _Tela_Busca_Cliente_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                          Tela_Pai.Tela_Em_Si,
                                          Busca_Cliente_Filtro,
                                          Busca_Cliente_Filtro.Text,
                                          New Thickness(10),
                                          Busca_Cliente_Filtro,
                                          False,
                                          True,
                                          True,
                                          True,
                                          True)
        _Tela_Busca_Cliente_Fornecedor.Buscar.Reseta_7_Segundos()
    End Sub

    Private Sub _Tela_Busca_Cliente_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente_Fornecedor.Terminou_Pesquisa
        ' Same early exit as the technician handler.
        If Cancelado Or Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

        ' The selection is read through Cli_For; unlike the technician, the displayed text here is
        ' Nome rather than Apelido.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

    Protected Sub Prepara_Filtros_Cli_For()
        ' A new filter object is built with True and "Cli_For", and a property-change notification
        ' is then raised on it.
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(True, "Cli_For")
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Envia_Propriedade_Alterada("")
    End Sub

#End Region

End Class
