' Code-behind for a WPF user control holding the filters of a general sales report: it opens
' lookups for the branch and supplier fields, shows help popups, and clears validation messages.
' The branch lookup goes through the parent screen's controller. The supplier lookup builds its
' own search window and copies the chosen record into that controller's supplier detail. The
' parent screen is found in the visual tree on first use and then cached.
Imports System.Windows.Controls
Imports S9_Funcoes.Funcoes
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows

Public Class UC_Rel_Vendas_Geral
    Private _Tela_Pai As Tela_Rel_Vendas
    ''' <summary>
    ''' The getter searches the ancestors for a Tela_Rel_Vendas only while the cached value is
    ''' Nothing, so it searches again on a later access if the control was not yet in the tree. The
    ''' setter can replace the cached value.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Vendas
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Vendas)
            _Tela_Pai = value
        End Set
    End Property
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Text_Filial is passed as the target field, and its current text is passed as the
        ' starting search term.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        Dim tb = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome")
        AddHandler tb.Alterou_Template, Sub(send, Nome_Template)
                                            tb.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                        End Sub
        tb.Controlador.Pesquisar_Fotos = (tb.Layout_Inicial = "Busca_Completa_CliFor")
        ' The filter is reset first, so earlier criteria do not carry over, and then limited to
        ' active suppliers, three records per page.
        With tb.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True
        End With
        ' The search window is at least as large as this control's current rendered size.
        tb.MinHeight = ActualHeight
        tb.MinWidth = ActualWidth
        ' The three copies from the selected record happen between setting Desabilita_Buscas to
        ' True and back to False. On cancel or an empty selection, nothing is copied, but the flag
        ' is still switched on and off.
        AddHandler tb.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento)
                                             Me.Tela_Pai.Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True
                                             If Entidade_Selecionada IsNot Nothing Then
                                                 Me.Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
                                                 Me.Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
                                                 Me.Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
                                             End If
                                             Me.Tela_Pai.Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
                                         End Sub
        ' The supplier's current text is the starting search term; the fifth parameter is left
        ' out, so it takes its default value.
        tb.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Dtp_Inicial, Text_Fornecedor.Text, , Text_Fornecedor)
    End Sub
    Private Popup_Ajuda_Filial As Ajuda_Rel_Vendas_Filial
    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click
        ' A new popup is created only if none exists or the last one was closed, so clicking while
        ' it is open does nothing.
        If Popup_Ajuda_Filial Is Nothing OrElse Popup_Ajuda_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Filial = New Ajuda_Rel_Vendas_Filial
            Popup_Ajuda_Filial.Mostrar(Me, B_Ajuda_Filial)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking either option clears the error messages across this whole control.
    ''' </summary>
    Private Sub Chk_Mostrar_Unchecked(sender As Object, e As RoutedEventArgs) Handles Chk_Mostrar_Localizacao.Unchecked, Chk_Mostrar_Estoque.Unchecked
        Limpa_Mensagens_Erro(Me)
    End Sub

    Private Sub Dtp_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Final.Data_Selecionada_Changed
        ' Choosing an end date clears the start date's error and warning, but only when an error
        ' is present.
        If Not String.IsNullOrEmpty(Dtp_Inicial.Mensagem_Erro) Then
            Dtp_Inicial.Mensagem_Erro = ""
            Dtp_Inicial.Mensagem_Atencao = ""
        End If
    End Sub
    Private Popup_Ajuda_Tipo As Ajuda_Rel_Venda_Tipo
    Private Sub B_Ajuda_Tipo_Rel_Vendas_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Tipo_Rel_Vendas.MouseUp
        ' This follows the same single-popup rule as the branch help, but it fires on MouseUp
        ' instead of Click.
        If Popup_Ajuda_Tipo Is Nothing OrElse Popup_Ajuda_Tipo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Tipo = New Ajuda_Rel_Venda_Tipo
            Popup_Ajuda_Tipo.Mostrar(Me, B_Ajuda_Tipo_Rel_Vendas)
        End If
    End Sub
    Private Popup_Ajuda_Estoque_Disponivel As Ajuda_Estoque_Disponivel_Rel
    Private Sub B_Ajuda_Estoque_Disponivel_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Estoque_Disponivel.MouseUp
        ' This is the same single-popup rule, applied to the available-stock help.
        If Popup_Ajuda_Estoque_Disponivel Is Nothing OrElse Popup_Ajuda_Estoque_Disponivel.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Estoque_Disponivel = New Ajuda_Estoque_Disponivel_Rel
            Popup_Ajuda_Estoque_Disponivel.Mostrar(Me, B_Ajuda_Estoque_Disponivel)
        End If
    End Sub

End Class
