' Adapts the shared product header to a simplified exchange, where each product typed in is one
' given back and is filed as an item of an entry controller. Services are refused, the search is
' locked to one item type, and several base hooks are overridden with empty bodies. Adding an item
' to the list opens a referenced fiscal document screen. Its Confirmou or Cancelou event then
' files the item under an entry controller in the exit screen controller's Controladores_Entrada,
' reusing one whose referenced document matches or creating one. That exit screen controller is
' the shared state: its price table, client or supplier, configured operation and entry list are
' read and written here, and a change of its Linha resets the item line.
Imports System.Windows.Controls
Imports S9_Classes
Imports System.ComponentModel
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes

Public Class UC_Movimento_Troca_Simplificada_Prod_Serv_Cabecalho

    Inherits UC_Movimento_Prod_Serv_Cabecalho

    'Classes
    Private WithEvents _Controlador_Tela_Saida As Classe_Movimento_Saida_Tela_Saida

    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento,
                   ByVal Controlador_Configuracoes As Movimento_Prod_Serv_Cabecalho_Configuracoes,
                   ByVal Container_Raiz As Grid,
                   ByVal Container_Desabilitar As Grid,
                   ByVal Controlador_Tela_Saida As Classe_Movimento_Saida_Tela_Saida)

        MyBase.New(Controlador_Movimento,
                   Controlador_Configuracoes,
                   Container_Raiz,
                   Container_Desabilitar,
                   False,
                   0,
                   False,
                   False,
                   True)

        ' Only products are accepted (see Validar_ProdServ_Localizado), so the label names
        ' products alone.
        Label_ProdServ.Text = "Produto"

        ' Stored after the base constructor returns. The field is declared WithEvents, so this
        ' assignment is what connects the PropertyChanged handler at the end of the class, and no
        ' Linha change is seen before it.
        Me._Controlador_Tela_Saida = Controlador_Tela_Saida

    End Sub

    ''' <summary>
    ''' Empty override, so the base editing of a listed line does not run on this screen.
    ''' </summary>
    Protected Overrides Sub Editar_Prod_Serv(ByVal Linha As Movimento_Item)

    End Sub
    ''' <summary>
    ''' Always False, so this screen never asks the base to cancel its key handling in the product
    ''' search.
    ''' </summary>
    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean

        Return False

    End Function

    Protected Overrides Sub Configura_Filtro_Prod_Serv(ByVal Tela_Busca As Tela_Busca_ProdServ_Avancada)

        ' Fixes the advanced search to the Consulta_2 item type; the Tipo_Item control is disabled
        ' below so the user cannot change it.
        Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = Ex_Enumeradores.Ler_Codigo(
            Classe_ProdServ_Filtros_Avancados.Tipo_Item.Consulta_2)

        Tela_Busca.Label_Titulo.Text = "Produtos - Consulta 2"

        Dim Filtro_Avancado_2 As UC_ProdServ_Busca_Avancada_Filtro_Consulta_2

        ' DirectCast assumes the search screen was built with the Consulta_2 filter control; any
        ' other control type throws InvalidCastException.
        Filtro_Avancado_2 = DirectCast(Tela_Busca.UserControl_Filtro, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2)

        Filtro_Avancado_2.Tipo_Item.IsEnabled = False

    End Sub

    Protected Overrides Function Cria_Detalhe_Lote(Optional ByVal Retorno_Foco As System.Windows.Controls.Control = Nothing) As ProdServLoteDetail

        Dim Retorno_Foco_Temp As Control = Retorno_Foco

        ' With no focus target given, focus goes back to the product search box; the series detail
        ' below does the same.
        If DirectCast(Retorno_Foco_Temp, Object) Is Nothing Then Retorno_Foco_Temp = Busca_ProdServ

        Return New UC_Detalhe_Prod_Serv_Lote_Devolucao_Saida(Retorno_Foco_Temp)

    End Function

    Protected Overrides Function Cria_Detalhe_Serie(ByVal Movimento_Item As Movimento_Item,
                                                    Optional ByVal Retorno_Foco As System.Windows.Controls.Control = Nothing) As UC_Detalhe_Prod_Serv_Serie

        Dim Retorno_Foco_Temp As Control = Retorno_Foco

        If DirectCast(Retorno_Foco_Temp, Object) Is Nothing Then Retorno_Foco_Temp = Me.Busca_ProdServ

        ' The item must be a Movimento_Item_Entrada, or the DirectCast throws
        ' InvalidCastException.
        Return New UC_Detalhe_Prod_Serv_Serie_Entrada(DirectCast(Movimento_Item, Movimento_Item_Entrada), Retorno_Foco_Temp)

    End Function
    ''' <summary>
    ''' Empty, so messages passed here are not shown on this screen.
    ''' </summary>
    Protected Overrides Sub Exibir_Texto_Saida(ByVal Mensagem As String)

    End Sub
    ''' <summary>
    ''' Empty, so the three ByRef values reach the caller exactly as passed in; only the price table
    ''' and the two sellers are adjusted here.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer,
                                                       ByRef Codigo As Integer,
                                                       ByRef Nome As String)

    End Sub
    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)

        ' The net effect is that Ordem always ends as the current line's stored price table order:
        ' a caller passing 3 while the line holds 5 gets 5 back, and one passing 5 keeps 5.
        If Ordem <> Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco Then

            Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco

        End If

    End Sub
    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer,
                                                    ByRef Codigo As Integer,
                                                    ByRef Nome As String)

        ' All three values are replaced only when the order differs and Detalhe_Vendedor1 has a
        ' value to save. With Ordem 0, a line holding 12 and Valor_Salvar set, the caller gets 12
        ' and the detail's key and text; if Valor_Salvar is Nothing, the caller keeps 0 even
        ' though the line holds 12.
        If Ordem <> Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor AndAlso DirectCast(
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar, Object) IsNot Nothing Then

            Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor
            ' CInt throws if Valor_Chave cannot be converted to Integer.
            Codigo = CInt(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave)
            Nome = CStr(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe)

        End If

    End Sub
    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer,
                                                    ByRef Codigo As Integer,
                                                    ByRef Nome As String)

        ' Same rule as Retorna_Dados_Vendedor1, read from the second seller's order and
        ' Detalhe_Vendedor2.
        If Ordem <> Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2 AndAlso DirectCast(
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar, Object) IsNot Nothing Then

            Ordem = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2
            Codigo = CInt(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave)
            Nome = CStr(Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe)

        End If

    End Sub

    ''' <summary>
    ''' Services cannot be exchanged. For products, unit price decimals follow the product's
    ''' fractional price setting, and the price is the one of the sale's price table.
    ''' </summary>
    Public Overrides Function Validar_ProdServ_Localizado(ByVal Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean

        ' The service check comes first, so a refused service leaves the decimal places and the
        ' item line's price table untouched.
        If Item.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then Return False

        ' Written on the shared configuration object, so unit price decimals follow the last
        ' product accepted until another one is found.
        Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.CASAS_DECIMAIS_VALOR_UNITARIO = Item.Preco_Fracionado_Casas_Decimais
        Me.Controlador_Movimento.Controlador_Itens.Linha.Ordem_Tabela_Preco = Me._Controlador_Tela_Saida.Linha.Ordem_Tabela_Preco

        Return True

    End Function

    Public Overrides Sub Validar_Item(ByVal Item As Movimento_Item)

        ' Calls the items controller directly with False instead of passing the item to the base
        ' validation.
        Me.Controlador_Movimento.Controlador_Itens.Validar(Item, False)

    End Sub

    ''' <summary>
    ''' Empty, so the grade entry of the base header is not shown here.
    ''' </summary>
    Protected Overrides Sub Exibir_Digita_Grade()

    End Sub

    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada

        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Saida,
                                                True,
                                                "Estilo_Borda_Externa_Movimento",
                                                "Estilo_Expander_Busca_Movimento",
                                                "Busca_ProdServ_Troca_Simplificada",
                                                True,
                                                New UC_Texto_Adicional_Busca_Avancada_2,
                                                False)

    End Function

    Protected Overrides Async Function Concluir_Adicionar(ByVal Adicionou_Na_Lista As Boolean,
                                                          ByVal Linha_Edicao As Movimento_Item) As Task

        ' When the item went into the list, the base completion is skipped and the document screen
        ' opens instead. The item is filed only later, when that screen raises Confirmou or
        ' Cancelou, not before this method returns.
        If Adicionou_Na_Lista Then

            Me.Exibir_Tela_Documentos_Fiscais_Referenciados(Linha_Edicao)

        Else

            ' Only an item that did not go into the list goes through the base completion.
            Await MyBase.Concluir_Adicionar(Adicionou_Na_Lista,
                                            Linha_Edicao)

        End If

    End Function

    Private Sub Exibir_Tela_Documentos_Fiscais_Referenciados(ByVal Item As Movimento_Item)

        ' The purpose is set on the movement before the screen is built; entry controllers created
        ' later for these items get the same NF_Devolucao purpose.
        Me.Controlador_Movimento.Linha.Finalidade = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Finalidade_NFe.NF_Devolucao)
        ' Each product given back is filed by the document typed for it: the screen opens on a blank one.
        Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Nova_Linha()

        ' The screen is given the same movement controller, so the document typed there lands in
        ' Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha, which
        ' Atribui_Item_Entrada_Atraves_Documento_Referenciado reads to match an entry controller.
        Dim Tela_Movimento As New UC_Movimento_Documentos_Fiscais_Referenciadas(Me.Controlador_Movimento,
                                                                                Me.Container_Raiz,
                                                                                Me.Container_Desabilitar,
                                                                                Me.Busca_ProdServ)

        ' Each lambda captures this Item, and each call builds a new screen with its own handlers:
        ' Confirmou files the item under the typed document, Cancelou under a blank one.
        AddHandler Tela_Movimento.Confirmou, Sub() Me.Atribui_Item_Entrada_Atraves_Documento_Referenciado(Item, False)
        AddHandler Tela_Movimento.Cancelou, Sub() Me.Atribui_Item_Entrada_Atraves_Documento_Referenciado(Item, True)

        ' Situation is locked and Voltar, Gravar and Buscar_Saidas are hidden, leaving Confirmar
        ' and Cancelar, which match the two events handled above.
        Tela_Movimento.Combo_Situacao.IsEnabled = False
        Tela_Movimento.Button_Confirmar.Visibility = Windows.Visibility.Visible
        Tela_Movimento.Button_Cancelar.Visibility = Windows.Visibility.Visible
        Tela_Movimento.Button_Voltar.Visibility = Windows.Visibility.Collapsed
        Tela_Movimento.Button_Gravar.Visibility = Windows.Visibility.Collapsed
        Tela_Movimento.Button_Buscar_Saidas.Visibility = Windows.Visibility.Collapsed

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Movimento,
                                                Me.Container_Raiz,
                                                Me.Container_Desabilitar)

    End Sub

    Private Sub Atribui_Item_Entrada_Atraves_Documento_Referenciado(ByVal Item As Movimento_Item,
                                                                    ByVal Sem_Documento_Referenciado As Boolean)

        Dim Controlador_Entrada As Classe_Entrada_Tela_Troca_Simplificada = Nothing

        If Sem_Documento_Referenciado Then

            ' Cancelar files the item with no document: what was typed on the document screen (a document it refused) stays out.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Nova_Linha()
            ' Takes the first entry controller that references no movement and whose document line
            ' is blank in every field (zero numbers, empty texts, no issue date), so items filed
            ' without a document are grouped under the first such entry.
            Controlador_Entrada = Me._Controlador_Tela_Saida.Controladores_Entrada.Where(
                Function(Controlador As Classe_Entrada_Tela_Troca_Simplificada)
                    ' And does not short-circuit, so every field is read for each controller in
                    ' the list.
                    Return Not Controlador.Linha.Ordem_Movimento_Referenciado.HasValue And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_Fornecedor = 0 And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_ECF = 0 And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Nota = "" And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Chave_Acesso = "" And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Modelo = "" And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Serie = "" And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Numero_Documento = 0 And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Sequencial_ECF = 0 And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Documento = "" And
                    Not Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Data_Emissao.HasValue

                End Function).FirstOrDefault

        Else

            ' Takes the first entry controller that references no movement and whose document
            ' equals the typed one in every field; Nullable.Equals makes two missing issue dates
            ' equal. With number 123 and series 1 typed, an entry holding 123 and series 1 with
            ' all else equal is reused, while one holding 124 is passed over and a new entry is
            ' made.
            Controlador_Entrada = Me._Controlador_Tela_Saida.Controladores_Entrada.Where(
                Function(Controlador As Classe_Entrada_Tela_Troca_Simplificada)
                    Return Not Controlador.Linha.Ordem_Movimento_Referenciado.HasValue And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_Fornecedor = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_Fornecedor And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_ECF = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Ordem_ECF And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Nota = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Nota And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Chave_Acesso = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Chave_Acesso And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Modelo = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Modelo And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Serie = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Serie And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Numero_Documento = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Numero_Documento And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Sequencial_ECF = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Sequencial_ECF And
                    Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Documento = Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Tipo_Documento And
                    Nullable.Equals(Controlador.Controlador_Documentos_Fiscais_Referenciados.Linha.Data_Emissao, Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha.Data_Emissao)

                End Function).FirstOrDefault

        End If

        ' No entry matched: a new one is built, given the return purpose, the current document,
        ' the configured exchange entry operation and the exit screen's client or supplier, then
        ' added to the list so later items with the same document reuse it.
        If Controlador_Entrada Is Nothing Then

            ' Looks for the configured exchange operation among the operation controllers of
            ' existing entries, so its data is reused without another lookup; FirstOrDefault gives
            ' Nothing when none matches or the list is empty.
            Dim Controlador_Operacao As Classe_Operacoes_Movimento_Entrada = DirectCast(Me._Controlador_Tela_Saida.Controladores_Entrada.Select(
                Function(C As Classe_Entrada_Tela_Troca_Simplificada)
                    Return C.Controlador_Operacoes
                End Function).FirstOrDefault(
                Function(O As Classe_Operacoes_Movimento)
                    Return O.Linha.Ordem = Me._Controlador_Tela_Saida.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA
                End Function), Classe_Operacoes_Movimento_Entrada)

            If Controlador_Operacao Is Nothing Then

                ' Only when no entry holds that operation is a new controller built and
                ' Acha1_Movimento_Ordem called with the configured order.
                Controlador_Operacao = New Classe_Operacoes_Movimento_Entrada
                Controlador_Operacao.Acha1_Movimento_Ordem(Me._Controlador_Tela_Saida.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA, False)

            End If

            ' The new entry uses the connection of the current movement's transaction.
            Controlador_Entrada = New Classe_Entrada_Tela_Troca_Simplificada(Me.Controlador_Movimento.Transacao.Conexao)

            Controlador_Entrada.Linha.Finalidade = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Finalidade_NFe.NF_Devolucao)

            Controlador_Entrada.Controlador_Documentos_Fiscais_Referenciados.Nova_Linha()
            ' In the cancel case the current document line was reset by Nova_Linha at the start of
            ' that branch, so the new entry gets a blank document, which is what the cancel lookup
            ' matches for the next item filed without one.
            Objetos.Transfere_Dados(Me.Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Linha,
                                    Controlador_Entrada.Controlador_Documentos_Fiscais_Referenciados.Linha,
                                    Nothing,
                                    Nothing,
                                    True)

            Objetos.Transfere_Dados(Controlador_Operacao.Linha,
                                    Controlador_Entrada.Controlador_Operacoes.Linha,
                                    Nothing,
                                    Nothing,
                                    True)

            ' Announces the copied operation line to anything bound to the entry operation
            ' controller's Linha property.
            Controlador_Entrada.Controlador_Operacoes.Envia_Propriedade_Alterada("Linha")

            ' The client or supplier data and order are copied only when the new entry's order
            ' differs from the exit screen's.
            If Controlador_Entrada.Linha.Ordem_Cli_For <> Me._Controlador_Tela_Saida.Linha.Ordem_Cli_For Then

                Objetos.Transfere_Dados(Me._Controlador_Tela_Saida.Controlador_Cli_For.Linha,
                                        Controlador_Entrada.Controlador_Cli_For.Linha,
                                        Nothing,
                                        Nothing,
                                        True)
                Controlador_Entrada.Linha.Ordem_Cli_For = Me._Controlador_Tela_Saida.Linha.Ordem_Cli_For

            End If

            Me._Controlador_Tela_Saida.Controladores_Entrada.Add(Controlador_Entrada)

        End If

        ' The entry item starts as a copy of the sale item's stored row, then has its identity,
        ' quantity and status fields reset.
        Dim View_Entrada As New View_Movimento_Prod_Serv

        Objetos.Transfere_Dados(Item.Linha_Banco_Dados,
                                View_Entrada,
                                Nothing,
                                Nothing,
                                True)

        ' Zero orders make the copy a new row with no movement of its own yet.
        View_Entrada.Ordem = 0
        View_Entrada.Ordem_Movimento = 0
        ' Quantity comes from the item, not from the copied row.
        View_Entrada.Quantidade_Itens = Item.Quantidade
        View_Entrada.Sequencia_Referenciada = Nothing
        ' Stock and financial flags start False on the copy, whatever the sale row held.
        View_Entrada.Estoque_Efetivado = False
        View_Entrada.Efetivado_Financeiro = False

        ' Bound to the entry's items controller, so it belongs to the entry and not to the sale
        ' movement.
        Dim Item_Entrada As New Movimento_Item_Entrada(Controlador_Entrada.Controlador_Itens)

        Item_Entrada.Linha_Banco_Dados = View_Entrada

        ' Lots and series are copied only when the sale row has any; both copies require Item to
        ' be a Movimento_Item_Entrada, or the DirectCast throws.
        If Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Any Then

            Adicionar_Itens_Lote_Troca_Simplificada(DirectCast(Item, Movimento_Item_Entrada),
                                                    Item_Entrada)

        End If

        If Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Any Then

            Adicionar_Itens_Serie_Troca_Simplificada(DirectCast(Item, Movimento_Item_Entrada),
                                                     Item_Entrada)

        End If

        ' Taxes are set from the entry's client or supplier state and operation line, which is why
        ' a new entry gets both copied first.
        Item_Entrada.Configura_Classe_Imposto(Controlador_Entrada.Controlador_Cli_For.Linha.Estado,
                                              Controlador_Entrada.Controlador_Operacoes.Linha)

        ' Copied on every add, so a reused entry also takes the movement's current
        ' Informacoes_Fisco.
        Controlador_Entrada.Linha.Informacoes_Fisco = Me.Controlador_Movimento.Linha.Informacoes_Fisco

        Controlador_Entrada.Adiciona_Prod_Serv(Item_Entrada)

        ' Raised for the returned list and its three totals before the exchanged value is
        ' recalculated.
        Me._Controlador_Tela_Saida.Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
        Me._Controlador_Tela_Saida.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
        Me._Controlador_Tela_Saida.Envia_Propriedade_Alterada("Maximo_Casas_Decimais_Produtos_Trocados")
        Me._Controlador_Tela_Saida.Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")
        Me._Controlador_Tela_Saida.Calcular_Valor_Produtos_Trocados()

        Log.Escrever(
            [Enum].Modulo.Movimento,
            [Enum].Telas.Troca_Simplificada_Saida,
            [Enum].Acao_INTERMEDIARIO.Inclusao,
            "Adicionou Produto na Troca Simplificada. Produto: " & Item.Linha_Banco_Dados.Codigo & " - " &
            Item.Linha_Banco_Dados.Nome & " Valor: " & Item.Linha_Banco_Dados.Preco_Final_Sem_Frete &
            " Seq.: " & Me.Controlador_Movimento.Linha.Sequencia & " Tipo Operação:" &
            Me.Controlador_Movimento.Linha.Tipo_Operacao)

    End Sub

    ''' <summary>
    ''' Each series row is transferred with Ordem, Ordem_Estoque_Atual_Serie,
    ''' Ordem_Movimento_Prod_Serv and Validacao passed as the names left out.
    ''' </summary>
    Private Sub Adicionar_Itens_Serie_Troca_Simplificada(ByVal Item As Movimento_Item_Entrada,
                                                         ByVal Item_Entrada As Movimento_Item_Entrada)

        Dim View_Entrada As View_Movimento_Prod_Serv_Serie

        For Each View_Entrada In Item.Linha_Banco_Dados.Lista_Serie

            Objetos.Transfere_Dados(View_Entrada,
                                    Item_Entrada.Controlador_Movimento_Item_Serie.Linha,
                                    New String() {"Ordem",
                                                  "Ordem_Estoque_Atual_Serie",
                                                  "Ordem_Movimento_Prod_Serv",
                                                  "Validacao"},
                                    Nothing,
                                    True)

            ' Gravar_Linha runs inside the loop, so each row is recorded before the next transfer
            ' writes into the same Linha property.
            Item_Entrada.Controlador_Movimento_Item_Serie.Gravar_Linha()

        Next

    End Sub

    ''' <summary>
    ''' Same steps as the series copy, over the lot rows, leaving out the lot's own order fields and
    ''' Validacao.
    ''' </summary>
    Private Sub Adicionar_Itens_Lote_Troca_Simplificada(ByVal Item As Movimento_Item_Entrada,
                                                        ByVal Item_Entrada As Movimento_Item_Entrada)

        Dim View_Entrada As View_Movimento_Prod_Serv_Lote

        For Each View_Entrada In Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote

            Objetos.Transfere_Dados(View_Entrada,
                                    Item_Entrada.Controlador_Movimento_Item_Lote.Linha,
                                    New String() {"Ordem",
                                                  "Ordem_Estoque_Atual_Lote",
                                                  "Ordem_Movimento_Prod_Serv",
                                                  "Validacao"},
                                    Nothing,
                                    True)

            Item_Entrada.Controlador_Movimento_Item_Lote.Gravar_Linha()

        Next

    End Sub

    ''' <summary>
    ''' Only a change of Linha is handled: the item line is replaced with a new one and then filled
    ''' with the movement's price table and the orders, codes and names of the two sellers and the
    ''' comissionado. Nova_Linha must come first so these defaults land on the fresh line.
    ''' </summary>
    Private Sub _Controlador_Tela_Saida_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Controlador_Tela_Saida.PropertyChanged

        Select Case e.PropertyName

            Case "Linha"

                Me.Controlador_Movimento.Controlador_Itens.Nova_Linha()

                ' CInt on the comissionado code throws if it cannot be converted to Integer.
                Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem,
                                                                                    Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                                                                                    Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome,
                                                                                    CInt(Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo),
                                                                                    Me.Controlador_Movimento.Controlador_Comissionado.Linha.Nome)

        End Select

    End Sub

End Class
