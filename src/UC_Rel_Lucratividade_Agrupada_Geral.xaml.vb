' Lets the user pick a branch and a supplier for the parent profitability report through lookup
' popups, and shows a help popup. The parent screen is found by walking up the visual tree and
' cached. Its Controlador supplies the branch and supplier detail objects that take the
' selections. Each supplier lens click builds a fresh search popup, filters it to active
' suppliers, sizes it to at least this control, and on a non-cancelled pick writes the chosen
' Cli_For's Codigo into the supplier detail's key.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Recursos
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Rel_Lucratividade_Agrupada_Geral

    Private _Tela_Pai As Tela_Rel_Lucratividade_Agrupada
    ''' <summary>
    ''' Parent lookup is lazy. Only a found parent is cached; if the lookup returns Nothing, the
    ''' next read searches the visual tree again.
    ''' </summary>
    Public Property Tela_Pai() As Tela_Rel_Lucratividade_Agrupada
        Get
            If IsNothing(_Tela_Pai) = True Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Lucratividade_Agrupada)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Lucratividade_Agrupada)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the most recently built supplier search. Its handlers are attached with AddHandler on
    ''' the new instance each time, not through Handles clauses.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Dim TF_Detalhes_Filial As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Filiais, Detalhe_Sub_Tabela_Padrao)
        TF_Detalhes_Filial = Tela_Pai.Controlador.Detalhe_Filial
        ' The branch search opens seeded with the text already in Text_Filial and passes "Nome" as
        ' the field argument.
        TF_Detalhes_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, New Thickness, Text_Filial, True, False, Ambiente.Estilo_Borda_Fundo_Modulos.Fundo_Modulo_Movimento, Nothing, 0, True, True, True, "")
        ' Only the local reference is dropped. The detail object stays with the parent's
        ' controller.
        TF_Detalhes_Filial = Nothing

    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Dim Tela = New CustomerSupplierSearchFilterView
        ' The filter view is reused here only to filter, so its save and clear buttons are hidden.
        Tela.B_Gravar.Visibility = Visibility.Hidden
        Tela.B_Limpar.Visibility = Visibility.Hidden

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                             {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                             "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                            Tela,
                                            Nothing, Nothing, False, False, Nothing, "",
                                            "Últimos Acessados",
                                            Nothing, True, Nothing, False,
                                            Ambiente.Versao_Shop.SemiLoja,
                                            New Classe_Cli_For(False, False),
                                            Nothing, Nothing, "", Nothing)

        ' Photo search stays on only while the complete CliFor template is active, and changes
        ' whenever the template changes.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub
        ' The same photo rule is applied once to the starting layout.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Earlier filter values are cleared first, so only these flags apply: suppliers only,
            ' active only, three records per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' The popup is at least this control's current rendered size. Before layout, ActualHeight
        ' and ActualWidth are 0, so there is no minimum.
        _Pesquisa_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Cliente.MinWidth = Me.ActualWidth

        AddHandler _Pesquisa_Cliente.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)
                                                            ' A cancelled search leaves the supplier key
                                                            ' unchanged. Otherwise the selection is cast to
                                                            ' Cli_For and its Codigo becomes the key.
                                                            If Cancelado = False Then
                                                                Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = CType(Entidade_Selecionada, S9_Classe_Dados.Cli_For).Codigo
                                                            End If
                                                        End Sub
        ' Thickness(10, 50, 10, 50) gives 10 on the left and right and 50 on the top and bottom.
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, DatePicker_Data_Inicial, Text_Fornecedor.Text, New Thickness(10, 50, 10, 50), Text_Fornecedor, False, True, True, True, True)

    End Sub

    Private Sub Ajuda_Filial_Lucratividade_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Ajuda_Filial_Lucratividade.MouseUp
        ' Static keeps the popup between clicks. A new one is shown only when none exists or the
        ' last one is closed, so clicks while it is open do nothing.
        Static Tela_Ajuda As S9_Telas.Ajuda_Filial_Lucratividade
        If IsNothing(Tela_Ajuda) = True OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela_Ajuda = New S9_Telas.Ajuda_Filial_Lucratividade
            Tela_Ajuda.Mostrar(Me, Me.Ajuda_Filial_Lucratividade, Nothing)
        End If
    End Sub

End Class
