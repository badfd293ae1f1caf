' Supplies the fiscal variants of the movement search controls. A button bar finds its host search
' screen by walking up the logical tree and watches that screen's result list. Its cancel button
' shows only while Somente_Cadastro is off and the selected row's operation type equals the
' Pre_Venda code. Both buttons raise events that carry the selected row for the host to act on.
' The filter subclasses load a resource grid of operation-type checkboxes and keep a fixed set
' visible, while the header subclass hides fiscal fields and sets a client filter flag.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_DirtyChecker

Partial Public Class UC_Movimento_Busca_Botoes_Adicionais_Fiscal
    Inherits UserControl

    Public Event Alterar_DAV_OS(Item_Selecionado As S9_Classe_Dados.View_Movimento_Pesquisa)
    Public Event Cancelar_PV(Item_Selecionado As S9_Classe_Dados.View_Movimento_Pesquisa)
    ''' <summary>
    ''' Cached host screen, filled on first read by the Tela_Pai getter unless it was assigned
    ''' before that.
    ''' </summary>
    Private _Tela_Pai As S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal, S9_Telas.Tela_Movimento_Saida_Fiscal)


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Tela_Pai As S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal, S9_Telas.Tela_Movimento_Saida_Fiscal)
        Get
            ' The lookup runs only while the field is Nothing, so an assigned host takes
            ' precedence. If no ancestor of this exact generic screen type exists, the getter
            ' returns Nothing and tries again on the next read. Loaded, the selection check and
            ' both click handlers use the result directly, so the control must sit inside such a
            ' screen.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Parent(Of S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal, S9_Telas.Tela_Movimento_Saida_Fiscal))(Me, Nothing)

            Return _Tela_Pai
        End Get
        Set(value As S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal, S9_Telas.Tela_Movimento_Saida_Fiscal))
            _Tela_Pai = value
        End Set
    End Property

    Private Sub UC_Movimento_Busca_Botoes_Adicionais_Fiscal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Verifica_Se_PV_Selecionada()

        ' Removing before adding leaves a single subscription when Loaded fires again, for example
        ' after the control is taken out of the tree and put back. Without it the check would run
        ' once more per selection change for each reload.
        RemoveHandler Tela_Pai.ListBox_Busca.SelectionChanged, AddressOf ListBox_Busca_SelectionChanged
        AddHandler Tela_Pai.ListBox_Busca.SelectionChanged, AddressOf ListBox_Busca_SelectionChanged
    End Sub

    Private Sub ListBox_Busca_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Verifica_Se_PV_Selecionada()
    End Sub


    ''' <summary>
    ''' Somente_Cadastro overrides everything else. Otherwise the button is visible only when a row
    ''' is selected and its Tipo_Operacao equals the code read from Operacao_Saida.Pre_Venda, so
    ''' having no selection also collapses it.
    ''' </summary>
    Private Sub Verifica_Se_PV_Selecionada()
        If S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
            B_Cancelar_PV.Visibility = Visibility.Collapsed
        Else
            If Tela_Pai.Item_Selecionado IsNot Nothing AndAlso Tela_Pai.Item_Selecionado.Tipo_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Pre_Venda) Then
                B_Cancelar_PV.Visibility = Visibility.Visible
            Else
                B_Cancelar_PV.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub


    Private Sub B_Alterar_DAV_OS_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_DAV_OS.Click
        ' This button has no visibility guard, so the row passed to subscribers may be Nothing
        ' when nothing is selected.
        RaiseEvent Alterar_DAV_OS(Tela_Pai.Item_Selecionado)
    End Sub

    Private Sub B_Cancelar_PV_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar_PV.Click
        RaiseEvent Cancelar_PV(Tela_Pai.Item_Selecionado)
    End Sub


End Class

Public Class UC_Movimento_Busca_Filtro_Basico_Entrada_Fiscal
    Inherits UC_Movimento_Busca_Filtro_Basico(Of S9_Classes.Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)
    ''' <summary>
    ''' Only the three listed names stay visible. Every other box is unchecked before it is
    ''' collapsed, so no hidden box is left checked.
    ''' </summary>
    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        Grid_Host_Tipo_Op.Children.Add(FindResource("Grid_Tipos_Operacoes_Entrada"))

        ' Children(0) is the resource just added only if the host grid was empty before the Add.
        ' The search then takes the first StackPanel found under it.
        For Each T As JaltaRioControls.JaltaRioCheckBox In JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Child(Of System.Windows.Controls.StackPanel)(Grid_Host_Tipo_Op.Children(0), Nothing).Children.OfType(Of JaltaRioControls.JaltaRioCheckBox)()
            Select Case T.Name
                Case "Tipo_Operacao_Compra", "Tipo_Operacao_Entrada_Ajuste_Estoque", "Tipo_Operacao_Devolucao_Cliente"
                    T.Visibility = Visibility.Visible
                Case Else
                    T.IsChecked = False
                    T.Visibility = Visibility.Collapsed
            End Select
        Next
    End Sub
End Class


Public Class UC_Movimento_Busca_Filtro_Basico_Saida_Fiscal(Of Controlador As {S9_Classes.Classe_Movimento_Saida_Tela_Saida, New}, Tela As {S9_Telas.Tela_Movimento_Saida, New})
    Inherits UC_Movimento_Busca_Filtro_Basico(Of Controlador, Tela)

    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()

        ' Runs after the base setup, which must already have created the seller search whose
        ' filter controller gets the Vendedor flag.
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        Grid_Host_Tipo_Op.Children.Add(FindResource("Grid_Tipos_Operacoes_Saida"))

        For Each T As JaltaRioControls.JaltaRioCheckBox In JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Child(Of System.Windows.Controls.StackPanel)(Grid_Host_Tipo_Op.Children(0), Nothing).Children.OfType(Of JaltaRioControls.JaltaRioCheckBox)()
            ' Pre_Venda is always shown. The two DAV boxes follow Somente_Cadastro: when it is
            ' true they are unchecked and collapsed, leaving only Pre_Venda visible. Any other
            ' name is unchecked and hidden.
            Select Case T.Name
                Case "Tipo_Operacao_Pre_Venda"
                    T.Visibility = Visibility.Visible
                Case "Tipo_Operacao_DAV", "Tipo_Operacao_DAV_OS"
                    If S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
                        T.IsChecked = False
                        T.Visibility = Visibility.Collapsed
                    Else
                        T.Visibility = Visibility.Visible
                    End If
                Case Else
                    T.IsChecked = False
                    T.Visibility = Visibility.Collapsed
            End Select
        Next
    End Sub
End Class

Public Class UC_Movimento_Busca_Filtro_Cabecalho_Saida_Fiscal(Of Controlador As {S9_Classes.Classe_Movimento, S9_Classe_Dados.IClasse_Dados_Busca_Simples, New}, Tela As {MovementScreenBase, New})
    Inherits UC_Movimento_Busca_Filtro_Cabecalho(Of Controlador, Tela)

    Protected Overrides Sub Esconde_Campos_Fiscal()
        ' Collapsed rather than Hidden, so these fields also give up their layout space.
        Grid_Estoque_Efetivado.Visibility = Visibility.Collapsed
        Grid_Financeiro_Efetivado.Visibility = Visibility.Collapsed
        Documento_Fiscal.Visibility = Visibility.Collapsed
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()

        ' Relies on the base call having prepared the client/supplier search before its filter
        ' controller gets Tipo_Cliente.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True
    End Sub

End Class
