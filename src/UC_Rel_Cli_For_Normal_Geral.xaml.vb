' Drives the filter panel of a customer and supplier report hosted inside a
' Tela_Rel_Cli_For_Normal screen. The report-type combo decides which detail checkboxes and the
' last-purchase grid are usable, and clears options that no longer apply. The magnifier on
' Text_Cli_For opens a customer/supplier search popup; its result is written into the parent
' controller's Detalhe_Cli_For. Branch selection is delegated to the parent controller, and a help
' popup explains the last-purchase filter. Every handler reaches the parent through Tela_Pai, so
' the control must sit inside that screen's visual tree.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class UC_Rel_Cli_For_Normal_Geral
    Inherits UserControl

#Region " Declarações "

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows this field; each magnifier
    ''' click assigns a new instance and VB moves the Handles binding to it.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private _Tela_Pai As Tela_Rel_Cli_For_Normal

#End Region

#Region " Propriedades "

    Public Property Tela_Pai As Tela_Rel_Cli_For_Normal
        Get
            ' The parent is searched up the visual tree only on first use and cached afterwards;
            ' the setter lets a caller supply it directly.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Cli_For_Normal)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Cli_For_Normal)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region " cbo_SelectionChanged "

    Private Sub cbo_Tipo_Rel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbo_Tipo_Rel.SelectionChanged

        Dim Verificar_Tipo As Boolean
        ' True only when the newly selected item is Clientes_Normal; if nothing was added, for
        ' example when the selection is cleared, it stays False.
        If e.AddedItems.Count > 0 Then Verificar_Tipo = DirectCast(e.AddedItems(0), Enum_Combo).Valor = Enumerador.Relatorios.Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Normal

        ' Boxes are unchecked before being disabled so that no disabled option stays checked.
        If Not Verificar_Tipo Then

            Me.chk_Cadastro.IsChecked = Verificar_Tipo
            Me.chk_Contatos.IsChecked = Verificar_Tipo
            Me.chk_Contatos_Efetuados.IsChecked = Verificar_Tipo
            Me.chk_Credito.IsChecked = Verificar_Tipo
            Me.chk_Dados.IsChecked = Verificar_Tipo
            Me.chk_Endereco.IsChecked = Verificar_Tipo
            Me.chk_Pagamento.IsChecked = Verificar_Tipo

        End If

        Me.chk_Cadastro.IsEnabled = Verificar_Tipo
        Me.chk_Contatos.IsEnabled = Verificar_Tipo
        Me.chk_Contatos_Efetuados.IsEnabled = Verificar_Tipo
        Me.chk_Credito.IsEnabled = Verificar_Tipo
        Me.chk_Dados.IsEnabled = Verificar_Tipo
        Me.chk_Endereco.IsEnabled = Verificar_Tipo
        Me.chk_Pagamento.IsEnabled = Verificar_Tipo


        ' The last-purchase filters apply to four types: normal, prospect, supplier and employee
        ' clients; any other type, or an empty selection, disables the grid and also unchecks
        ' CheckBox_Imprime_Data.
        If e.AddedItems.Count > 0 AndAlso (CType(e.AddedItems(0), Enum_Combo).Valor = Enumerador.Relatorios.Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Normal _
        Or CType(e.AddedItems(0), Enum_Combo).Valor = Enumerador.Relatorios.Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Prospect _
        Or CType(e.AddedItems(0), Enum_Combo).Valor = Enumerador.Relatorios.Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Fornecedores _
        Or CType(e.AddedItems(0), Enum_Combo).Valor = Enumerador.Relatorios.Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Funcionarios) Then

            Me.Grid_Ultima_Compra.IsEnabled = True

        Else

            Me.CheckBox_Imprime_Data.IsChecked = False
            Me.Grid_Ultima_Compra.IsEnabled = False

        End If

    End Sub

#End Region

#Region " Clicou Lupa "

    Private Sub JaltaRioTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Cli_For.Clicou_Lupa

        ' The filter view is embedded in the search popup with its save and clear buttons hidden,
        ' so it works only as a search filter here.
        Dim Area_Troca As New CustomerSupplierSearchFilterView

        Area_Troca.B_Gravar.Visibility = Windows.Visibility.Hidden

        Area_Troca.B_Limpar.Visibility = Windows.Visibility.Hidden

        ' A fresh search screen is built on every click, offering three layout templates, with the
        ' given filter view as its custom area.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For) _
                                                  ("Clientes e Fornecedores - Busca", _
                                                   {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, _
                                                   "", _
                                                   "", _
                                                   "Nome", _
                                                   Area_Troca, _
                                                   Nothing, _
                                                   Nothing, _
                                                   False, _
                                                   False, _
                                                   Nothing, _
                                                   "", _
                                                   "Últimos Acessados", _
                                                   Nothing, _
                                                   True, _
                                                   Nothing, _
                                                   False, _
                                                   S9_Ambiente.Ambiente.Versao_Shop.Normal, _
                                                   New Classe_Cli_For(False, False), _
                                                   Nothing, _
                                                   Nothing, _
                                                   "", _
                                                   Nothing)

        ' Photos are searched only in the complete layout; this handler keeps the flag in step
        ' whenever the user switches template.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub

        ' The starting layout gets the same rule here, since the handler covers only later
        ' switches.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            ' Earlier filter values are cleared, then every person type is enabled, active and
            ' inactive records are both included, and paging is set to 3 records.
            .Limpar_Propriedades()

            .Tipo_Cliente = True : .Tipo_Comissionado = True : .Tipo_Outros = True : .Tipo_Revendedor = True : .Tipo_Fornecedor = True
            .Tipo_Funcionario = True : .Todos_Ativo_Inativo = True : .Registros_Pagina = 3 : .Ativo = True

        End With

        ' The popup is made at least as large as this control's current rendered size.
        _Pesquisa_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Cliente.MinWidth = Me.ActualWidth

        _Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.Text_Cli_For, "", New Thickness(30, 25, 30, 25), Me.Text_Cli_For, False, True, True, True, True)

    End Sub

#End Region

#Region " Get_Dado "

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves the previously chosen value untouched.
        If Cancelado Then Exit Sub

        ' The returned movement entity is cast to Cli_For, so the search must hand back a Cli_For
        ' instance; only its Ordem key is stored for the report.
        Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem

    End Sub

#End Region

#Region " Clicou Lupa Filial "

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' Branch lookup is handled by the parent controller's Detalhe_Filial_Ultima_Compra, seeded
        ' with whatever is typed in Busca_Filial.
        Me.Tela_Pai.Controlador.Detalhe_Filial_Ultima_Compra.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Filiais - Busca", Me.cbo_Tipo_Rel, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Me.Busca_Filial, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region " Ajuda Ultima Compra "

    Private Sub B_Ajuda_Ultima_Compra_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Ultima_Compra.MouseUp

        ' Static keeps the popup reference between clicks; a new popup is created only when none
        ' exists or the last one is closed, so repeated clicks while it is open do not stack
        ' copies.
        Static Ajuda_Ultima_Compra As Ajuda_Ultima_Compra

        If Ajuda_Ultima_Compra Is Nothing OrElse Ajuda_Ultima_Compra.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda_Ultima_Compra = New Ajuda_Ultima_Compra

            Ajuda_Ultima_Compra.Mostrar(DirectCast(Me, Windows.Controls.UserControl), Me.B_Ajuda_Ultima_Compra)

        End If

    End Sub

#End Region

End Class
