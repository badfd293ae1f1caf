' Code-behind for the filter panel of a consumption-bills search screen. The panel finds its
' enclosing search screen through the visual tree and sends save and clear requests to that
' screen's filter controller. The supplier field opens a nested supplier search whose filter is
' preset to active suppliers only. The chosen supplier is written into the parent filter's
' supplier detail. Closing a menu commits what was typed: the date pickers refresh their dates,
' and the supplier text box pushes its text to its binding source.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes

Public Class TelaContasConsumoBuscaFiltro
#Region "Variaveis Globais"
    ''' <summary>
    ''' WithEvents lets the Terminou_Pesquisa handler follow whichever instance is assigned, and
    ''' each magnifier click assigns a fresh one.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    Private _Tela_Pai As _
            Tela_Busca_Simples(Of S9DbContext, Contas_Consumo, Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen)
#End Region

#Region "Variaveis"
    ''' <summary>
    ''' The parent is found lazily by walking up the visual tree and cached once found. If the panel
    ''' is not yet inside such a screen, the lookup gives Nothing and is retried on the next read,
    ''' so every handler below depends on the panel being placed in the tree.
    ''' </summary>
    Public Property Tela_Pai() As _
        Tela_Busca_Simples(Of S9DbContext, Contas_Consumo, Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen)
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples _
                    (Of S9DbContext, Contas_Consumo, Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value _
                As Tela_Busca_Simples(Of S9DbContext, Contas_Consumo, _
                    Contas_Consumo_Detalhe, Classe_Contas_Consumo, ConsumptionItemsScreen))
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' A save failure is shown as a modal error dialog tied to the save button. The dialog uses
    ''' Tela_Pai itself, so it needs the parent to resolve.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Try
            Me.Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", _
                "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbCrLf & vbCrLf & ex.Message, _
                Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Minimo, Nothing, Me.B_Gravar, Nothing, "", _
                TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        ' This call has no error handling, so any exception from clearing propagates to the
        ' caller.
        Me.Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

    Private Sub MenuItem_Data_Emissao_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) _
                    Handles MenuItem_Data_Emissao.IsVisibleChanged
        ' The update runs only when the menu item becomes hidden, that is when its menu closes.
        ' NewValue is an Object used as a Boolean through implicit conversion.
        If e.NewValue Then Exit Sub
        Me.DatePicker_Data_Emissao.Atualiza_Data()
    End Sub
    Private Sub MenuItem_Data_Entrada_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) _
        Handles MenuItem_Data_Entrada.IsVisibleChanged
        If e.NewValue Then Exit Sub
        Me.DatePicker_Data_Entrada.Atualiza_Data()
    End Sub
    Private Sub TextBusca_Fornec_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBusca_Fornec.Clicou_Lupa

        ' Each click builds a new supplier search screen, offering three templates and a
        ' recent-items list.
        Me._Pesquisa_Fornecedor = New _
            Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", _
            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, _
            "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _
            New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, _
            S9_Ambiente.Ambiente.Versao_Shop.Retaguarda, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Photos are searched only while the full template is active, and this handler keeps the
        ' flag in step with template changes.
        AddHandler Me._Pesquisa_Fornecedor.Alterou_Template, _
            Sub(send As Object, Nome_Template As String)
                Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
            End Sub
        ' The flag is set once here from the initial layout, because the handler above reacts only
        ' to changes.
        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _
            (Me._Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            ' The filter is cleared before the flags are set, so no earlier state remains. Only
            ' the supplier type and active records stay selected, with 3 records per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Ativo = True
            .Todos_Ativo_Inativo = False
            .Inativo = False
            .Registros_Pagina = 3
        End With
        ' The search opens anchored to the text box, and its current text is used as the starting
        ' query.
        Me._Pesquisa_Fornecedor.Abrir_Selecao(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.TextBusca_Fornec, Me.TextBusca_Fornec.Text, New Thickness(30, 25, 30, 25), Me.Tela_Pai.Buscar, False, True, True, True, True)
    End Sub
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, _
            ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' A cancelled search or an empty selection leaves the parent filter untouched.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        With Me.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Cli_For
            ' Searches stay disabled while the three values are written and are re-enabled
            ' afterwards.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub M_Fornecedor_SubmenuClosed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles M_Fornecedor.SubmenuClosed
        ' The binding source is updated explicitly when the submenu closes. GetBindingExpression
        ' gives Nothing if Text has no binding, which would make this call fail.
        Me.TextBusca_Fornec.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

#End Region
End Class
