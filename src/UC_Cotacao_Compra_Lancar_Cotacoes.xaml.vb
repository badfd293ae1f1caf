' Code-behind for a purchase-quotation panel that manages the suppliers taking part in a quotation
' and starts the e-mailing of quotation requests to them. Every action goes through Tela_Pai,
' whose Controlador_Cotacao holds the supplier list and performs the add, remove and selection
' tracking, so Tela_Pai must be set before any handler runs. Adding flows from the add button to a
' supplier search screen built on first use, whose Terminou_Pesquisa event feeds
' Adiciona_Fornecedor. E-mailing builds a target list from a menu option, checks that each target
' has an e-mail, creates the e-mail controller and then shows the e-mail screen. Both grids swap
' cell templates on sort so the sorted field is the highlighted one.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Classe_Locais_Estoque
Imports S9_Classes
Imports S9_Classes.Classe_Produtos
Imports S9_Ambiente
Imports S9_Excecao.Excecoes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports DocumentFormat.OpenXml.Office2010.CustomUI
Imports System.Windows.Forms

Partial Public Class UC_Cotacao_Compra_Lancar_Cotacoes

#Region "Propriedades"

    ''' <summary>
    ''' Supplier search screen, created on the first call to Localiza_Fornecedor and reused
    ''' afterwards; WithEvents lets its Terminou_Pesquisa event reach the handler below.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' E-mail screen, replaced by a new instance on every e-mail menu action; each instance gets
    ''' its own Fechou handler that hides it again.
    ''' </summary>
    Private WithEvents _Tela_Email As UC_Cotacao_Compra_Enviar_Email

    ''' <summary>
    ''' Suppliers targeted by the current e-mail action; rebuilt on every menu click, so it never
    ''' carries targets from an earlier send.
    ''' </summary>
    Private _Lista_Envio_Email As New List(Of View_Movimento_Cotacao_Compra_Fornecedores)

    ''' <summary>
    ''' Owning screen; every handler here dereferences it, so it must be assigned before the control
    ''' is used.
    ''' </summary>
    Public Property Tela_Pai As Tela_Cotacao_Compra

#End Region

#Region "Eventos"

    Private Sub Button_Adiciona_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Fornecedor.Click

        'Força o dirty Checker a carregar.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        ' Opens the search; the chosen supplier arrives later through
        ' _Pesquisa_Fornecedor_Terminou_Pesquisa, not as a return value.
        Localiza_Fornecedor()

    End Sub

    Private Sub Button_Remove_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Fornecedor.Click

        ' Same dirty-checker load as on add, done before the confirmation dialog opens.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        'Abre dialogo de confirmação.
        Remove_Fornecedor()

    End Sub

    Private Sub Lista_Fornecedor_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Fornecedor.SelectionChanged

        'Apenas um item selecionado pode ser trabalhado.
        If Lista_Fornecedor.SelectedItems.Count > 1 Then

            'Existe mais de um item selecionado.
            Exit Sub

        End If

        ' With one or zero rows selected, SelectedItem is that row or Nothing.
        Dim Linha_Selecao As View_Movimento_Cotacao_Compra_Fornecedores = Lista_Fornecedor.SelectedItem

        ' Stays 0 when nothing is selected, so the controller receives 0 as "no supplier" after
        ' the selection is cleared.
        Dim Ordem_Selecionada As Int32

        If Linha_Selecao IsNot Nothing Then

            Ordem_Selecionada = Linha_Selecao.Ordem_Fornecedor

        End If

        ' With several rows selected the method exits above, so the controller keeps the order of
        ' the last single selection.
        Tela_Pai.Controlador_Cotacao.Ordem_Fornecedor_Selecionado = Ordem_Selecionada

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' A cancelled search adds nothing.
        If Cancelado = False Then

            ' The entity is cast to Cli_For once per field; Ordem is used for the duplicate check
            ' and Codigo, Nome and the two phones are passed on to the controller.
            Adiciona_Fornecedor(DirectCast(Entidade_Selecionada, Cli_For).Ordem, DirectCast(Entidade_Selecionada, Cli_For).Codigo, DirectCast(Entidade_Selecionada, Cli_For).Nome, DirectCast(Entidade_Selecionada, Cli_For).Fone_1, DirectCast(Entidade_Selecionada, Cli_For).Fone_2)

        End If

    End Sub

    Private Sub Menu_Email_Click(sender As Object, e As RoutedEventArgs)

        ' An option matching none of the three texts below leaves the target list empty after the
        ' Clear.
        Dim Opcao As String = ""

        'Pega a opção selecionada.
        Opcao = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        ' Only matters for the selected-only option, which adds to the existing list; the other
        ' two options assign a new list.
        _Lista_Envio_Email.Clear()

        If Opcao = "MENU_EMAIL_SOMENTE_SELECIONADO" Then 'Somente o selecionado.

            Dim Linha_Selecionada As View_Movimento_Cotacao_Compra_Fornecedores = Lista_Fornecedor.SelectedItem()

            ' Without a selected row the user is warned and no validation, controller or screen is
            ' created.
            If Linha_Selecionada Is Nothing Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione um fornecedor para enviar o e-mail.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,, Lista_Fornecedor)
                Exit Sub
            End If

            _Lista_Envio_Email.Add(Linha_Selecionada)

        End If

        If Opcao = "MENU_EMAIL_SOMENTE_NAO_ENVIADOS" Then 'Somente os não enviados.

            ' Takes only suppliers whose Email_Enviado flag is False, for example 2 of 5 rows if 3
            ' were already sent.
            _Lista_Envio_Email = (From F As View_Movimento_Cotacao_Compra_Fornecedores In Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Lista
                             Where F.Email_Enviado = False
                             Select F).ToList

        End If

        If Opcao = "MENU_EMAIL_TODOS" Then 'Todos.

            _Lista_Envio_Email = (From F As View_Movimento_Cotacao_Compra_Fornecedores In Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Lista
                                 Select F).ToList


        End If

        Try

            ' Focus goes back to the grid first so dialogs raised below return to it.
            Lista_Fornecedor.Focus()

            'Valida dados orçamento.
            Validar_Fornecedores(_Lista_Envio_Email)

            'Cria o controlador de email.
            Tela_Pai.Controlador_Cotacao.Controlador_Email = New Classe_Movimento_Cotacao_Compra_Enviar_Email(Tela_Pai.Controlador_Cotacao)

            ' The controller is created before the screen because the screen is given this panel
            ' and the target list and is shown right after; a validation failure skips both,
            ' leaving the previous Controlador_Email untouched.
            _Tela_Email = New UC_Cotacao_Compra_Enviar_Email(Me, _Lista_Envio_Email)

            'Anima a exibição da tela.
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Email, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Email.Combo_Config_Layout)

            'Adiciona eventos.
            AddHandler _Tela_Email.Fechou, Sub()

                                               'Volta foco ao grid.
                                               S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Tela_Email, 300, 0, True, Sub() Lista_Fornecedor.Focus(), False, Nothing)

                                           End Sub

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' Validation failures from Validar_Fornecedores show their collected message as a
            ' warning rather than an error.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,, Lista_Fornecedor)

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,, Lista_Fornecedor)

        End Try

    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' When the supplier column is sorted by code, the cell template that highlights the code is
    ''' used; any other sort path for that column highlights the name. Columns that are not template
    ''' columns, or have another header, are left alone.
    ''' </summary>
    Private Sub Lista_Fornecedor_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles Lista_Fornecedor.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            'Coluna de template.
            Dim Coluna As JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Fornecedor" Then

                If e.SortMemberPath = "Cli_For_Codigo" Then

                    'Usa o template com código em destaque.
                    Coluna.CellTemplate = FindResource("Template_Fornecedor_Destaque_Codigo")

                Else

                    'Usa o template com o nome em destaque.
                    Coluna.CellTemplate = FindResource("Template_Fornecedor_Destaque_Nome")

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same template swap as the supplier grid, applied to the Produto, Tamanho and Cor template
    ''' columns, each keyed on its own code sort path; a sort by any other member of those columns
    ''' selects the name template.
    ''' </summary>
    Private Sub Datagrid_Itens_Alterou_Ordenacao(ByVal sender As Object, ByVal e As Alterou_OrdenacaoEventArgs) Handles Datagrid_Itens.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            'Coluna de template.
            Dim Coluna As JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Produto" Then


                If e.SortMemberPath = "Prod_Serv_Codigo" Then

                    'Usa o template com código em destaque.
                    Coluna.CellTemplate = FindResource("Template_Produto_Destaque_Codigo")

                Else

                    'Usa o template com o nome em destaque.
                    Coluna.CellTemplate = FindResource("Template_Produto_Destaque_Nome")

                End If

            End If

            If e.Coluna.Header = "Tamanho" Then

                If e.SortMemberPath = "Tamanhos_Codigo" Then

                    'Usa o template com código em destaque.
                    Coluna.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")

                Else

                    'Usa o template com o nome em destaque.
                    Coluna.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")

                End If

            End If

            If e.Coluna.Header = "Cor" Then

                If e.SortMemberPath = "Cores_Codigo" Then

                    'Usa o template com código em destaque.
                    Coluna.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")

                Else

                    'Usa o template com o nome em destaque.
                    Coluna.CellTemplate = FindResource("Template_Cor_Destaque_Nome")

                End If

            End If


        End If

    End Sub

    Public Sub Localiza_Fornecedor()

        ' First call builds the search screen with three layouts and a default filter view; later
        ' calls keep the screen but reset its filter.
        If IsNothing(_Pesquisa_Fornecedor) Then

            'Inicializa o objeto personalizada de uma forma especifica, para cada tela.
            Dim Conf_Padrao_Filtro As New CustomerSupplierSearchFilterView()

            'Pesquisa Fornecedor. A classe da mesmo conf_padrao_filtro ja preenchida ja para configurar no controlador.
            _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                         New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                         "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                         "Nome",
                                                                                                                         Conf_Padrao_Filtro, , , , , , , , , , , , ,
                                                                                                                         New Classe_Cli_For(False, False))

            'Verifica se mostra as fotos.
            AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_CliFor", True, False)

            ' Photos are searched only when the starting layout is the full one; the handler above
            ' keeps this in step when the user switches layout.
            _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        Else

            ' A fresh filter on reuse discards whatever the user set in the previous search before
            ' the type flags below are applied.
            _Pesquisa_Fornecedor.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")

        End If

        'Só deseja carregar Fornecedores.
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente = False
        ' Both paths end here, so every search is restricted to the supplier type with all other
        ' entity types switched off.
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Outros = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Funcionario = False

        'Abre o modal de seleção de entidade.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Button_Adiciona_Fornecedor, , New Thickness(30, 25, 30, 25), Button_Adiciona_Fornecedor)

    End Sub

    ''' <summary>
    ''' Suppliers are identified by Ordem, not by Codigo, when checking for duplicates.
    ''' </summary>
    Public Function Ja_Adicionou_Fornecedor(Ordem As Int32) As Boolean

        'Verifica se já existe o fornecedor
        Return Tela_Pai.Controlador_Cotacao.Ja_Adicionou_Fornecedor(Ordem)

    End Function

    Public Sub Adiciona_Fornecedor(Ordem_Fornecedor As Int32, Codigo_Fornecedor As Int64, Nome_Fornecedor As String, Fone1 As String, Fone2 As String)

        'Traz o foco para o botão quando acessado pelo ENTER
        Button_Adiciona_Fornecedor.Focus()

        ' Every failure path shows a dialog that returns focus to the add button; only the
        ' unexpected-exception path is titled "Erro".
        Try

            ' Checked here so a duplicate is rejected with a fixed message before the controller
            ' is called; the controller may still raise Valor_Ja_Esta_na_Lista, handled below.
            If Ja_Adicionou_Fornecedor(Ordem_Fornecedor) = True Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O Fornecedor selecionado já esta na lista.", Nothing, Nothing, False, , , , Button_Adiciona_Fornecedor)
                Exit Sub
            End If

            'Passa o controle para adicionar o movimento de cotação e propaga alterações.
            Tela_Pai.Controlador_Cotacao.Adiciona_Fornecedor(Ordem_Fornecedor, Codigo_Fornecedor, Nome_Fornecedor, Fone1, Fone2)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False,, , , Button_Adiciona_Fornecedor)

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Ja_Esta_na_Lista

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , Button_Adiciona_Fornecedor)

        Catch ex As S9_Excecao.Excecoes.Validacao.Quantidade_Maxima_Itens_Lista

            ' This case shows a fixed text instead of the exception message.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "A quantidade máxima de fornecedores já foi informada.", Nothing, Nothing, False, , , , Button_Adiciona_Fornecedor)

        Catch ex As Exception

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False,, , , Button_Adiciona_Fornecedor)

        End Try

    End Sub

    Public Sub Remove_Fornecedor()

        ' Removing needs at least one selected row; the confirmation dialog is skipped otherwise.
        If Lista_Fornecedor.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um fornecedor para remover.", Nothing, Nothing, False, , , , Button_Remove_Fornecedor)
            Exit Sub
        End If

        Dim Dialogo_Pergunta As S9_Funcoes.Dialogo

        'Cria o dialogo de pergunta
        Dialogo_Pergunta = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) fornecedor(es) selecionado(s) ?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", , , Button_Remove_Fornecedor)
        ' Removal runs inside the dialog callback, so it happens only after the user answers;
        ' choosing "Não" removes nothing.
        AddHandler Dialogo_Pergunta.Dialogo_Concluido, Sub(Dialogo_Mensagem, Parametros)
                                                           'Se o usuário optou por cancelar executar, então sai do método.
                                                           If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                           Do While Lista_Fornecedor.SelectedItems.Count > 0

                                                               Dim Codigo_Deletado As Int64? = DirectCast(Lista_Fornecedor.SelectedItems(0), View_Movimento_Cotacao_Compra_Fornecedores).Cli_For_Codigo
                                                               Dim Nome_Deletado As String = DirectCast(Lista_Fornecedor.SelectedItems(0), View_Movimento_Cotacao_Compra_Fornecedores).Cli_For_Nome

                                                               ' All selected rows are copied into a new list
                                                               ' before removal, so the controller receives a
                                                               ' snapshot rather than the live SelectedItems
                                                               ' collection it will change.
                                                               Dim Fornecedores_Remover As New List(Of View_Movimento_Cotacao_Compra_Fornecedores)(Lista_Fornecedor.SelectedItems.Cast(Of View_Movimento_Cotacao_Compra_Fornecedores))

                                                               Tela_Pai.Controlador_Cotacao.Remover_Fornecedor(Fornecedores_Remover)

                                                               'Caso o grid esteja vazio, repassa o foco para o botão de adicionar fornecedor
                                                               If Tela_Pai.Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Lista.Count = 0 Then
                                                                   ' With no suppliers left, focus is sent to the add
                                                                   ' button instead of the now-empty grid once the
                                                                   ' dialog closes.
                                                                   Dialogo_Pergunta.Retorno_Foco = Button_Adiciona_Fornecedor
                                                               End If

                                                           Loop

                                                       End Sub

    End Sub

    ''' <summary>
    ''' Collects one line per supplier without an e-mail and throws once at the end, so the user
    ''' sees every missing address together; an empty list passes.
    ''' </summary>
    Public Sub Validar_Fornecedores(Lista_Envio_Email As List(Of View_Movimento_Cotacao_Compra_Fornecedores))

        'Guarda a mensagem de erro a ser exibida.
        Dim Mensagem As String = ""

        'Verifica se existe fornecedores sem email preenchido.
        For Each FO As View_Movimento_Cotacao_Compra_Fornecedores In Lista_Envio_Email

            ' In Visual Basic a Nothing string equals "", so a missing e-mail and an empty one are
            ' both reported.
            If FO.Cli_For_Email = "" Then Mensagem += "O fornecedor " & FO.Cli_For_Codigo & " - " & FO.Cli_For_Nome & " não possui e-mail cadastrado." & vbNewLine

        Next

        If Mensagem <> "" Then 'Validações falharam.

            'Adiciona a mensagem de correção dos erros de validação.
            Mensagem += "Favor Corrigir."

            ' With two suppliers missing e-mail, the message holds two lines followed by "Favor
            ' Corrigir.", and Menu_Email_Click shows it as a warning.
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Fornecedores", Mensagem)

        End If

    End Sub

#End Region


End Class
