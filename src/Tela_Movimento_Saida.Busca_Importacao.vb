' Opens the searches and menu actions that bring items from other documents into this outgoing
' movement: entries, other outgoing movements, transfers and service orders. Each entry point runs
' its checks in a fixed order (offline mode, effectivation, permission, vendor, configuration). On
' the first failure it shows an "Atenção" dialog and returns without opening anything. When the
' checks pass, it builds a search or dialog and hooks its completion event to a small context
' object (EntradaBuscaContext, ImportaOrdensHolder, ImportarOrdemServicoContext) or to
' OnSearchClosed, and that handler carries the work on. Chosen items reach Importar_Itens_Saida,
' which refuses items with a controlled CFOP when no customer is set and otherwise hands them to
' Importar_Itens_MenuOpcao.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Excecao
Imports S9_Ambiente
Imports S9_Campos_Expansiveis
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Utilitarios.Controles
Imports Dialogo = S9_Funcoes.Dialogo
Imports Dialogo_Resultado = S9_Funcoes.Dialogo_Concluido_EventArgs
Imports S9_Funcoes

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota

    ''' <summary>
    ''' Named Boolean constants used in place of the literals in comparisons and arguments
    ''' throughout the class.
    ''' </summary>
    Private Const Falso As Boolean = False, Verdadeiro As Boolean = True

#Region " Buscar Movimento - Saída "

    ''' <summary>
    ''' Opens an entry search so an incoming movement can be imported into this outgoing one, the
    ''' reverse of this screen's own type. The permission message names supplier returns, and when
    ''' it is refused the dialog hands focus back to Importar_Operacao_Contraria.
    ''' </summary>
    Protected Overrides Sub Buscar_Movimento_Tipo_Inverso()
        If Controlador_Movimento.Permissoes_Movimento.PODE_IMPORTAR_ENTRADA_NA_DEV_FORNECEDOR(Nothing) = Falso Then
            Exibir_Dialogo("Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar entrada na operação de devolução ao fornecedor.",
                           Importar_Operacao_Contraria,
                           Falso,
                           Nothing)
            Exit Sub
        End If

        ' When items must be imported for the current vendor, a vendor has to be set first. With
        ' VISUALIZAR_PROD_SERV_VENDEDOR1 on, the order is read from the current item line and
        ' errors point at the item vendor field. Otherwise it comes from the header's
        ' Ordem_Vendedor1 and the dialog focus stays on B_Gravar.
        If Controlador_Movimento.Configuracoes_Movimento.IMPORTAR_PRODUTOS_VENDEDOR_ATUAL Then
            Dim Ordem_Vendedor As Integer = 0
            Dim Controle_Erro As System.Windows.Controls.Control = B_Gravar
            If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 Then
                Ordem_Vendedor = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
                Controle_Erro = _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor
            Else
                Ordem_Vendedor = Controlador_Movimento.Linha.Ordem_Vendedor1
            End If

            ' An order of 0 means no vendor was informed, so the search is not opened.
            If Ordem_Vendedor = 0 Then
                Dim Mensagem As String = "É necessário informar o vendedor dos produtos. Favor verificar."
                Exibir_Dialogo("Atenção", Mensagem, Controle_Erro, Falso, Nothing)
                ' The error text is put on the vendor field even when the dialog's focus went to
                ' B_Gravar, so the field is marked in both cases.
                _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor.Mensagem_Erro = Mensagem
                Exit Sub
            End If
        End If

        ' The entry controller is created with True and flagged as an item import before it is
        ' handed to the search screen, which uses it as its controller.
        Dim Classe_Buscar = New Classe_Movimento_Entrada_Tela_Entrada(Verdadeiro)
        Classe_Buscar.Busca_Importacao_Itens = Verdadeiro

        ' Marks that a movement search is in progress. It is set only after every check above has
        ' passed, so a refused attempt leaves the flag untouched.
        Buscando_Movimento = Verdadeiro

        Dim Controle_Busca = New UC_Movimento_Busca_Filtro_Basico_Entrada
        ' Saving and clearing filters is hidden for this import search.
        Controle_Busca.B_Gravar.Visibility = Visibility.Collapsed
        Controle_Busca.B_Limpar.Visibility = Visibility.Collapsed
        ' A new entry search screen is built on every call; unlike the outgoing search below,
        ' nothing is kept in a field for reuse.
        Dim Tela_Busca_Entrada = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)("Entradas - Busca",
                                                                                                                                                                        {"Busca_Simples_Movimento", "Busca_Completa_Movimento"},
                                                                                                                                                                        "Estilo_Expander_Busca_Movimento",
                                                                                                                                                                        "Estilo_Borda_Externa_Movimento",
                                                                                                                                                                        "Nome",
                                                                                                                                                                        Controle_Busca,
                                                                                                                                                                        Nothing,
                                                                                                                                                                        Nothing,
                                                                                                                                                                        Falso,
                                                                                                                                                                        Falso,
                                                                                                                                                                        Nothing,
                                                                                                                                                                        "",
                                                                                                                                                                        "Últimos Acessados",
                                                                                                                                                                        Nothing,
                                                                                                                                                                        Verdadeiro,
                                                                                                                                                                        Nothing,
                                                                                                                                                                        Falso,
                                                                                                                                                                        Ambiente.Versao_Shop.Todas,
                                                                                                                                                                        Classe_Buscar,
                                                                                                                                                                        New UC_Movimento_Busca_Filtro_Cabecalho_Entrada(),
                                                                                                                                                                        New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)(),
                                                                                                                                                                        "Movimento_Entrada",
                                                                                                                                                                        Nothing)

        ' When the selected template is "Busca_Completa_Movimento", results are laid out in a wrap
        ' panel. An editable list is started first if the list box has no items source yet.
        If Tela_Busca_Entrada.Templates.SelectedItem IsNot Nothing AndAlso
           DirectCast(Tela_Busca_Entrada.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento" Then
            Dim WrapPanelTemplate = DirectCast(Tela_Busca_Entrada.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)

            If WrapPanelTemplate IsNot Nothing Then
                Tela_Busca_Entrada.ListBox_Busca.ItemsPanel = WrapPanelTemplate
            End If

            If Tela_Busca_Entrada.ListBox_Busca.ItemsSource Is Nothing Then
                Tela_Busca_Entrada.Controlador.Inicia_Lista_Editavel(Nothing)
            End If

            Tela_Busca_Entrada.Usar_Wrap_Panel = Verdadeiro
        End If

        ' The context keeps both the search screen and this screen. The two AddHandler delegates
        ' hold on to it, so it lives as long as the search screen does.
        Dim Contexto_Busca As New EntradaBuscaContext With {.SearchBox = Tela_Busca_Entrada, .OutputScreen = Me}
        AddHandler Tela_Busca_Entrada.Alterou_Template, AddressOf Contexto_Busca.ApplySearchPanel
        AddHandler Tela_Busca_Entrada.Terminou_Pesquisa, AddressOf Contexto_Busca.ImportSelectedMovement

        ' Opens over this screen's own root and body with a margin of 45 on the sides and 40 at
        ' top and bottom. Focus goes back to the product/service search box in the items header.
        Tela_Busca_Entrada.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual(), "", New Thickness(Left:=45, Top:=40, Right:=45, Bottom:=40), Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, Falso, Verdadeiro, Falso, Falso, Falso)
    End Sub

    ''' <summary>
    ''' Opens the outgoing movement search. Busca_Importacao_Itens on the given controller picks
    ''' between two modes: importing items from another outgoing movement, or a plain search to open
    ''' one.
    ''' </summary>
    Public Overrides Sub Buscar_Movimento(ByVal Container_Raiz As System.Windows.Controls.Grid,
                                          ByVal Container_Desabilitar As System.Windows.Controls.Grid,
                                          ByVal Retorno_Foco As System.Windows.Controls.Control,
                                          ByVal Controlador As S9_Classes.Classe_Movimento,
                                          ByVal Exibir_Grade_Prod_Serv As Boolean,
                                          Optional ByVal Permite_Salvar_Filtros As Boolean = Verdadeiro)
        ' The vendor check runs only in import mode. It follows the same rules as
        ' Buscar_Movimento_Tipo_Inverso.
        If Controlador.Busca_Importacao_Itens AndAlso
           Controlador_Movimento.Configuracoes_Movimento.IMPORTAR_PRODUTOS_VENDEDOR_ATUAL Then
            Dim Ordem_Vendedor As Integer = 0
            Dim Controle_Erro As System.Windows.Controls.Control = B_Gravar

            If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 Then
                Ordem_Vendedor = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
                Controle_Erro = _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor
            Else
                Ordem_Vendedor = Controlador_Movimento.Linha.Ordem_Vendedor1
            End If

            If Ordem_Vendedor = 0 Then
                Dim Mensagem As String = "É necessário informar o vendedor dos produtos. Favor verificar."
                Exibir_Dialogo("Atenção", Mensagem, Controle_Erro, Falso, Nothing)
                _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor.Mensagem_Erro = Mensagem
                Exit Sub
            End If
        End If

        ' Title and parameter name used for a plain search; import mode replaces both below.
        Dim Titulo_Busca As String = "Saídas - Busca"
        Dim Nome_Parametro_Classe_Saida As String = "Movimento_Saida"

        ' DirectCast throws InvalidCastException if the controller is not a
        ' Classe_Movimento_Saida_Tela_Saida.
        Dim Controlador_Saida = DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida)

        ' The cached screen is rebuilt whenever its title no longer fits the mode. An import
        ' always drops it and rebuilds it under the import title. A later plain search then finds
        ' the title "Importar Prod./Serv. de Outra Saída - Busca", which differs from "Saídas -
        ' Busca", and drops it again. Two plain searches in a row reuse the same screen.
        If Controlador.Busca_Importacao_Itens Then
            _Tela_Busca_Simples = Nothing
            Titulo_Busca = "Importar Prod./Serv. de Outra Saída - Busca"
            Nome_Parametro_Classe_Saida = "Importar_Itens_Movimento_Saida"
        Else
            If _Tela_Busca_Simples IsNot Nothing Then
                If _Tela_Busca_Simples.Label_Titulo.Text <> Titulo_Busca Then
                    _Tela_Busca_Simples = Nothing
                End If
            End If
        End If

        ' The F11 search permission applies only to a plain search; import mode skips it.
        If Controlador.Busca_Importacao_Itens = Falso AndAlso
           Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_F11 = Falso Then
            Exibir_Dialogo("Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para buscar saídas.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If

        Buscando_Movimento = Verdadeiro

        Dim Controle_Busca = New UC_Movimento_Busca_Filtro_Basico_Saida

        ' A user allowed to find only their own sales gets the vendor filter filled with their own
        ' order, code and nickname, and the vendor panel is disabled so it can't be changed. The
        ' values are set while Desabilita_Buscas is on, and the flag is turned off again
        ' afterwards.
        If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_PROPRIAS_F11 Then
            Controlador_Saida.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = Verdadeiro
            Controlador_Saida.Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = Ambiente.Usuario_Atual.Instancia.Ordem

            Controlador_Saida.Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = Ambiente.Usuario_Atual.Instancia.Codigo
            Controlador_Saida.Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = Ambiente.Usuario_Atual.Instancia.Apelido

            Controlador_Saida.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = Falso
            Controle_Busca.Stack_Vendendor.IsEnabled = Falso
        End If

        ' Filter save and clear buttons are hidden when the caller does not allow saving filters.
        If Permite_Salvar_Filtros = Falso Then
            Controle_Busca.B_Gravar.Visibility = Visibility.Collapsed
            Controle_Busca.B_Limpar.Visibility = Visibility.Collapsed
        End If

        ' The filter control built above is passed in only here. When a cached screen is reused,
        ' it keeps the filter control from the call that created it. OnSearchClosed is attached
        ' once per created screen, so reuse does not add duplicate handlers.
        If IsNothing(_Tela_Busca_Simples) Then
            _Tela_Busca_Simples = New Tela_Busca_Movimento_Saida(Titulo_Busca, Controle_Busca, Exibir_Grade_Prod_Serv, DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida), Nome_Parametro_Classe_Saida)

            AddHandler _Tela_Busca_Simples.Terminou_Pesquisa, AddressOf OnSearchClosed
        End If

        ' Applies the same wrap-panel layout as the entry search when the complete template is
        ' selected.
        If _Tela_Busca_Simples.Templates.SelectedItem IsNot Nothing AndAlso
           CType(_Tela_Busca_Simples.Templates.SelectedItem, Template_Busca).Nome_Template = "Busca_Completa_Movimento" Then
            Dim WrapPanelTemplate = DirectCast(_Tela_Busca_Simples.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)

            If WrapPanelTemplate IsNot Nothing Then
                _Tela_Busca_Simples.ListBox_Busca.ItemsPanel = WrapPanelTemplate
            End If

            If _Tela_Busca_Simples.ListBox_Busca.ItemsSource Is Nothing Then
                _Tela_Busca_Simples.Controlador.Inicia_Lista_Editavel(Nothing)
            End If

            _Tela_Busca_Simples.Usar_Wrap_Panel = Verdadeiro
        End If

        ' Opens inside the containers given by the caller, with focus returning to Retorno_Foco
        ' and the current tab's focus object also passed along.
        _Tela_Busca_Simples.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Retorno_Foco, "", New Thickness(Left:=45, Top:=40, Right:=45, Bottom:=40), Retorna_Objeto_Foco_Aba_Atual(), Falso, Verdadeiro, Falso, Falso, Falso)
    End Sub

#End Region

#Region " Opcao - Importar Prod./Serv. de Saida - Menu Opções "

    ''' <summary>
    ''' Confirmation dialog whose completion event is handled below through WithEvents.
    ''' </summary>
    Private WithEvents _Dialogo_Importar_Itens_Novamente As Dialogo

    ''' <summary>
    ''' Only an exact "Não" stops the import; any other selected button goes on to Importar_Itens.
    ''' </summary>
    Private Sub _Dialogo_Importar_Itens_Novamente_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Resultado) Handles _Dialogo_Importar_Itens_Novamente.Dialogo_Concluido
        If _Dialogo_Importar_Itens_Novamente.Botao_Selecionado = "Não" Then Exit Sub
        Importar_Itens()
    End Sub

    ''' <summary>
    ''' Entry point for items chosen from another document. Without a customer, the list is scanned
    ''' for the first item whose product has a controlled CFOP. If one is found, nothing is
    ''' imported, because the CFOP cannot be resolved without a customer. Example: three items with
    ''' one controlled and Cli_For Nothing gives the dialog and no import. With a customer set, the
    ''' scan is skipped.
    ''' </summary>
    Private Async Sub Importar_Itens_Saida(ByVal Lista_Itens As IEnumerable(Of Movimento_Item),
                                           ByVal Cli_For As View_Cli_For_Movimento)
        If Cli_For Is Nothing Then
            If Lista_Itens IsNot Nothing Then
                Dim Prod_Serv_Control_CFOP = (From Itm In Lista_Itens
                                              Where Itm.Linha_Banco_Dados.Prod_Serv_Possui_CFOP_Controlado = Verdadeiro).FirstOrDefault

                If Prod_Serv_Control_CFOP IsNot Nothing Then
                    Exibir_Dialogo("Atenção",
                                   "Existem itens com CFOP controlado e não é possível importar sem saber qual é o cliente/empresa para a saída." & vbTab &
                                   "Favor primeiro definir um cliente/empresa para esta saída e depois sim, importar os itens.",
                                   Retorna_Objeto_Foco_Aba_Atual(),
                                   Falso)
                    Exit Sub
                End If
            End If

        End If

        ' A null list falls through to here and is ignored there. No prefix message is passed, so
        ' an error dialog shows only the exception text.
        Importar_Itens_MenuOpcao(Lista_Itens:=Lista_Itens,
                                 Cli_For:=Cli_For,
                                 Exceprions_Message:=Nothing)
    End Sub

    ''' <summary>
    ''' Imports the items into the sale (it takes the customer given when it has none) and works out
    ''' the items' commissions again; the items refused are listed with why, an error stops it
    ''' (shown after Exceprions_Message, when given).
    ''' </summary>
    Private Sub Importar_Itens_MenuOpcao(ByVal Lista_Itens As IEnumerable(Of Movimento_Item),
                                         ByVal Cli_For As View_Cli_For_Movimento,
                                         ByVal Exceprions_Message As String)
        ' Nothing to import when the list is null.
        If Lista_Itens Is Nothing Then Exit Sub
        Dim Itens_Nao_Importados As Dictionary(Of Movimento_Item, Exception)
        Try
            ' The controller returns the items it refused, each mapped to the exception explaining
            ' why. Commissions are recalculated and the log entry written only when the import
            ' call itself did not throw.
            Itens_Nao_Importados = Controlador_Movimento.Importar_Itens(Lista_Itens, Cli_For)
            Controlador_Movimento.Controlador_Itens.Recalcular_Comissao_Itens()
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Outros, "Importou Itens.")
        Catch ex As Exception
            ' The optional message goes on its own line ahead of the exception text; a null or
            ' empty one adds nothing.
            Exibir_Dialogo("Atenção", If(String.IsNullOrEmpty(Exceprions_Message), "", Exceprions_Message & vbCrLf) & ex.Message, Retorna_Objeto_Foco_Aba_Atual(), Verdadeiro)
            Exit Sub
        End Try
        ' Refused items are listed in a separate panel only when at least one exists; a fully
        ' successful import shows nothing.
        If Itens_Nao_Importados.Count > 0 Then
            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Importados, Tela_Raiz, Tela_Em_Si, "Itens não importados", Retorna_Objeto_Foco_Aba_Atual())
        End If
    End Sub

    ''' <summary>
    ''' Starts importing items from a transfer. Checks run in order: offline database, already
    ''' effectivated, permission, vendor. A confirmation dialog follows, and only then the transfer
    ''' search.
    ''' </summary>
    Private Sub Importar_Itens_Transferencia_MouseUp(sender As Object, e As RoutedEventArgs) Handles Importar_Itens_Transferencia.MouseUp
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção",
                           "Não será possível importar produtos/serviços de transferência quando estiver em modo offline.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If

        ' Once either stock or finances are effectivated, the movement can no longer be changed,
        ' so the import is refused.
        If Controlador_Movimento.Linha.Efetivado_Estoque = Verdadeiro OrElse
           Controlador_Movimento.Linha.Efetivado_Financeiro = Verdadeiro Then
            Exibir_Dialogo("Atenção",
                           "Esta saída já foi efetivada e não pode ser alterada.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If


        ' The permission method is given the refusal text as well. The same text is then shown in
        ' this screen's own dialog.
        If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_IMPORTAR_PROD_SERV_TRANSFERENCIA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de transferência.") = Falso Then
            Exibir_Dialogo("Atenção",
                                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de transferência.",
                                           Retorna_Objeto_Foco_Aba_Atual(),
                                           Falso,
                                           Nothing)
            Exit Sub
        End If


        ' Unlike the search paths, the vendor check here is not tied to
        ' IMPORTAR_PRODUTOS_VENDEDOR_ATUAL. Its dialog focus always goes to the vendor field.
        Dim Ordem_Vendedor As Integer = 0
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 Then
            Ordem_Vendedor = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
        Else
            Ordem_Vendedor = Controlador_Movimento.Linha.Ordem_Vendedor1
        End If
        'Caso o vendedor1 seja obrigatório, sendo vizualizado prod/serv vendedor 1 ou não, sempre vai verificar.
        If Ordem_Vendedor = 0 Then
            Dim Mensagem As String = "É necessário informar o vendedor dos produtos. Favor verificar."
            Exibir_Dialogo("Atenção", Mensagem, Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor, Falso, Nothing)
            Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Vendedor.Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' Asks for confirmation with "Sim"/"Não" and "Não" as the default button, warning that an
        ' already effectivated transfer should be imported through an operation that does not move
        ' stock.
        Dim Dialogo_Mensagem = New Dialogo(Me.Tela_Raiz,
                                              Me.Tela_Em_Si,
                                              "Atenção",
                                              "Esta rotina importa os produtos de uma Transferência. Se a transferência já foi efetivada use uma operação que não altere o estoque. Deseja continuar?",
                                              {"Sim", "Não"},
                                              {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                              False,
                                              "Não",
                                              S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                              Nothing,
                                              Me.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ,
                                              False,
                                              "",
                                              True,
                                              False)

        ' The holder gets the dialog's completion and opens the transfer search from there, with a
        ' reference back to this screen.
        Dim Importacao As New ImportaOrdensHolder With {.Screen = Me}
        AddHandler Dialogo_Mensagem.Dialogo_Concluido, AddressOf Importacao.OpenTransferSearch
    End Sub

    ''' <summary>
    ''' Starts importing a service order. Checks run in order: offline database, services allowed by
    ''' the configuration, already effectivated, permission.
    ''' </summary>
    Private Sub Importar_Ordem_Servico_MouseUp(sender As Object, e As RoutedEventArgs) Handles Importar_Itens_OS.MouseUp
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção",
                            "Não será possível importar uma ordem de serviço quando estiver em modo offline.",
                            Retorna_Objeto_Foco_Aba_Atual(),
                            Falso,
                            Nothing)
            Exit Sub
        End If

        If Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS = Falso Then
            Exibir_Dialogo("Atenção",
                           "Essa tela está configurada para não aceitar serviços.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Efetivado_Estoque = Verdadeiro OrElse
           Controlador_Movimento.Linha.Efetivado_Financeiro = Verdadeiro Then
            Exibir_Dialogo("Atenção",
                           "Esta saída já foi efetivada e não pode ser alterada.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If

        If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_IMPORTAR_OS("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar ordem de serviço.") = Falso Then
            Exibir_Dialogo("Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar ordem de serviço.",
                           Retorna_Objeto_Foco_Aba_Atual(),
                           Falso,
                           Nothing)
            Exit Sub
        End If

        ' The service order screen opens with its customer filter preset to the order of this
        ' movement's current customer.
        Dim Tela_OS = New ServiceOrderImportScreen(ServiceOrderImportScreen.Aberta_Por.Tela_Saida, Me.Tela_Raiz, Me.Tela_Em_Si, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
        Tela_OS.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
        ' The context receives the copied service order details and applies them to this screen.
        Dim Importacao As New ImportarOrdemServicoContext With {.OrdemServico = Tela_OS, .Screen = Me}
        AddHandler Tela_OS.Copiar_Detalhes_OS, AddressOf Importacao.OnOrdemServicoCopied
    End Sub

    ''' <summary>
    ''' Lists the service orders already imported into this movement.
    ''' </summary>
    Private Sub Mostrar_OS_Importada_MouseUp(sender As Object, e As RoutedEventArgs) Handles Mostrar_OS_Importada.MouseUp
        Mostra_Ordens_Importadas()
    End Sub

#End Region

End Class
