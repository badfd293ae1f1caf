' Specializes the movement item header for transfers between branches: it limits item search to
' products, swaps in transfer-specific lot and serial detail screens, and leaves the commission,
' seller, price table and status text hooks empty. A product code comes either from typing or from
' the advanced search, whose completion handler fills the search box and moves focus to the
' quantity field. Localiza_Produto runs the base lookup and then checks the incoming side's input
' tax class, while Validar_ProdServ_Localizado rejects blocked products and, when _Permite_Servico
' is off, services. The typed controller holds both the outgoing and incoming transfer
' controllers, which the tax check and the grade entry screen read together.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Prod_Serv_Cabecalho_Transferencia
    Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region "Atributos"
    ''' <summary>
    ''' Parent transfer screen; item editing is handed to it, and its own parent supplies the
    ''' controller passed to the base constructor.
    ''' </summary>
    Private _Tela_Pai As UC_Transferencia_Filiais_Produtos
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Re-exposes the base controller under the transfer type so members such as
    ''' Controlador_Entrada_Transferencia are reachable; the Return converts the base value, so it
    ''' must actually be of that type.
    ''' </summary>
    Public Overloads ReadOnly Property Controlador_Movimento() As Classe_Saida_Tela_Transferencia
        Get
            Return MyBase.Controlador_Movimento
        End Get
    End Property
#End Region

#Region "Construtores"
    Public Sub New(Tela_Pai As UC_Transferencia_Filiais_Produtos, Controlador_Configuracoes As Movimento_Prod_Serv_Cabecalho_Configuracoes, Container_Raiz As Grid, Container_Desabilitar As Grid, Unir_Itens_Iguais As Boolean)

        ' Only Unir_Itens_Iguais is taken from the caller; every other base option is fixed here.
        MyBase.New(Tela_Pai.Tela_Pai.Controlador, Controlador_Configuracoes, Container_Raiz, Container_Desabilitar, False, 0, False, Unir_Itens_Iguais, False)

        _Tela_Pai = Tela_Pai
        ' The label reads "Produto" because the search type and filter below admit products only.
        Label_ProdServ.Text = "Produto"

    End Sub
#End Region

#Region "Métodos"
    Protected Overrides Function Cancelar_KeyDown_Busca_ProdServ() As Boolean
        Return False
    End Function

    Protected Overrides Sub Configura_Filtro_Prod_Serv(Tela_Busca As Tela_Busca_ProdServ_Avancada)
        ' Forces the filter to products ("P") before the search screen shows anything.
        Tela_Busca.Controlador.Controlador_Filtro_Busca_Avancada.Tipo_Prod_Serv = "P"
        ' The type check guards the cast, so other filter panels are left untouched; disabling
        ' StackPanel_Tipo stops the user from switching the type back to services.
        If Tela_Busca.Expander_Buscar.Content IsNot Nothing AndAlso TypeOf Tela_Busca.Expander_Buscar.Content Is UC_ProdServ_Busca_Avancada_Filtro_Consulta_2 Then
            With CType(Tela_Busca.Expander_Buscar.Content, UC_ProdServ_Busca_Avancada_Filtro_Consulta_2)
                .StackPanel_Tipo.IsEnabled = False
            End With
        End If
    End Sub

    Protected Overrides Function Cria_Detalhe_Lote(Optional Retorno_Foco As Control = Nothing) As ProdServLoteDetail
        ' Without an explicit target, focus returns to the add item button when the lot screen
        ' closes.
        If Retorno_Foco Is Nothing Then Retorno_Foco = Button_Adicionar_Item
        Return New UC_Detalhe_Prod_Serv_Lote_Transferencia_Entre_Filiais(Retorno_Foco)
    End Function

    Protected Overrides Function Cria_Detalhe_Serie(Movimento_Item As Movimento_Item, Optional Retorno_Foco As Control = Nothing) As UC_Detalhe_Prod_Serv_Serie
        If Retorno_Foco Is Nothing Then Retorno_Foco = Busca_ProdServ
        ' The item is cast to Movimento_Item_Saida, so only outgoing items may be passed here.
        Return New UC_Detalhe_Prod_Serv_Serie_Saida(CType(Movimento_Item, Movimento_Item_Saida), Retorno_Foco, True, False)
    End Function

    ''' <summary>
    ''' Empty override, so nothing is displayed for this header.
    ''' </summary>
    Protected Overrides Sub Exibir_Texto_Saida(Mensagem As String)

    End Sub

    ''' <summary>
    ''' Empty, so the ByRef values come back exactly as the caller passed them.
    ''' </summary>
    Protected Overrides Sub Retorna_Dados_Comissionado(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)
    End Sub

    Protected Overrides Sub Retorna_Dados_Tabela_Preco(ByRef Ordem As Integer)

    End Sub

    Protected Overrides Sub Retorna_Dados_Vendedor1(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)

    End Sub

    Protected Overrides Sub Retorna_Dados_Vendedor2(ByRef Ordem As Integer, ByRef Codigo As Integer, ByRef Nome As String)

    End Sub

    Public Overrides Sub Validar_Item(Item As Movimento_Item)
        ' Delegates to the items controller with False as the second argument.
        Controlador_Movimento.Controlador_Itens.Validar(Item, False)
    End Sub


    Public Overrides Sub Exibir_Tela_Busca_ProdServ()
        Dim Tela_Busca As Tela_Busca_ProdServ_Avancada = Instanciar_Tela_Busca_ProdServ()

        ' _Localizando stays True while the search screen is open and is reset in
        ' OnPesquisaAvancadaTerminou, including on cancel.
        _Localizando = True
        ' The current search box text seeds the search.
        Tela_Busca.Abrir_Selecao(Container_Raiz, Container_Desabilitar, Me, Busca_ProdServ.Text, New Thickness(10, 10, 10, 10), Nothing, False, True, True, 0)

        ' A new search screen is created on every call, so each handler is attached to its own
        ' instance.
        AddHandler Tela_Busca.Terminou_Pesquisa, AddressOf OnPesquisaAvancadaTerminou
    End Sub

    Protected Overrides Function Instanciar_Tela_Busca_ProdServ() As Tela_Busca_ProdServ_Avancada

        Return New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Produto,
                                                True,
                                                "Estilo_Borda_Externa_Movimento",
                                                "Estilo_Expander_Busca_Movimento",
                                                "",
                                                True,
                                                New UC_Texto_Adicional_Busca_Avancada_2,
                                                False)

    End Function


    Public Overrides Function Localiza_Produto() As Boolean
        ' The tax class check runs only after the base lookup succeeds; a failed lookup instead
        ' clears the current product photo.
        Dim Resultado As Boolean = MyBase.Localiza_Produto()
        If Resultado Then
            Try
                Valida_Classe_Imposto_Entrada_Produto()
            Catch Ex As Exception
                ' Resetting the product order detaches the rejected product from the current line
                ' before the message is shown.
                Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv = 0

                ' Once the dialog closes, the callback clears the search text, keeps the message
                ' as the box's error and returns focus to it; the method returns False without
                ' waiting for this.
                Exibir_Dialogo("Atenção", Ex.Message, Busca_ProdServ, False,
                               Sub()
                                   Busca_ProdServ.Text = ""
                                   Busca_ProdServ.Mensagem_Erro = Ex.Message
                                   Busca_ProdServ.Focus()
                               End Sub, False)

                Return False
            End Try
        Else
            Controlador_Movimento.Foto_Produto_Atual = Nothing

        End If

        Return Resultado
    End Function

    Public Overrides Function Validar_ProdServ_Localizado(Item As Funcoes_Util_Dados.Retorno_Encontra_Produto) As Boolean
        ' The connection is opened for the blocked checks only and is disposed before the service
        ' check, which needs no database.
        Using Db = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

            If Ambiente.Seguranca.Habilita_Corporate Then
                ' For a grid product with both size and color set, the product is rejected if
                ' either the product itself or that exact color/size combination is blocked; for
                ' example, an unblocked product whose color 3, size 2 grade row is blocked is
                ' still refused.
                If Item.Tipo = Tipos_Prod_Serv.Grade.Ler_Codigo AndAlso Item.Ordem_Tamanho <> 0 AndAlso Item.Ordem_Cor <> 0 Then
                    If (From Produto In Db.Set(Of Prod_Serv)()
                        Join grade In Db.Set(Of Prod_Serv_Grade)()
                        On Produto.Ordem Equals grade.Ordem_Prod_Serv
                        Where grade.Ordem_Prod_Serv = Item.Ordem And grade.Ordem_Cor = Item.Ordem_Cor And
                        grade.Ordem_Tamanho = Item.Ordem_Tamanho And (Produto.Bloqueado_Movimento Or grade.Bloqueado_Movimento)
                        Select grade.Ordem_Prod_Serv).Any Then

                        Dim Mensagem As String = "Este produto está bloqueado para movimentação."

                        Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ, False, Nothing, False)

                        Busca_ProdServ.Mensagem_Erro = Mensagem

                        Return False
                    End If
                Else
                    ' Any other item is refused only when the product row itself is blocked.
                    If (From P In Db.Set(Of Prod_Serv)()
                        Where P.Ordem = Item.Ordem And P.Bloqueado_Movimento).Any Then

                        Dim Mensagem As String = "Este produto está bloqueado para movimentação."

                        Exibir_Dialogo("Atenção", Mensagem, Busca_ProdServ, False, Nothing, False)

                        Busca_ProdServ.Mensagem_Erro = Mensagem

                        Return False
                    End If
                End If

            End If


        End Using

        ' Unlike the blocked case, this clears the search text and sets no error message on the
        ' box.
        If Not _Permite_Servico AndAlso Item.Tipo = Tipos_Prod_Serv.Servico.Ler_Codigo Then

            Dim Msg As String = "Não é possível lançar serviços para Transferência entre Filiais."

            Exibir_Dialogo("Atenção", Msg, Busca_ProdServ, False, Nothing, False)

            Busca_ProdServ.Text = ""

            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Exibir_Digita_Grade()
        ' Both the outgoing and incoming state and operation are passed so the grade screen can
        ' work with each side of the transfer.
        Dim Tela As New Tela_Digita_Grade(Busca_ProdServ,
                                                                        Controlador_Movimento.Controlador_Cli_For.Linha.Estado,
                                                                        Controlador_Movimento.Controlador_Operacoes.Linha,
                                                                        Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Cli_For.Linha.Estado,
                                                                        Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Operacoes.Linha,
                                                                        Controlador_Movimento.Controlador_Saida_Transferencia.Linha.Mostrar_Preco,
                                                                        True, True, Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                        Ambiente.Filial_Atual.Instancia.Optante_Simples)

        ' The description label and field are hidden on this grade screen.
        Tela.Label_Desc.Visibility = Visibility.Collapsed
        Tela.Desc_Campo.Visibility = Visibility.Collapsed

        Exibir_Tela(Tela, Container_Raiz, Container_Desabilitar, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        AddHandler Tela.Terminou_Selecao,
            Sub(Lista_Produtos_Grade As ObservableCollection(Of View_Movimento_Prod_Serv))

                ' Each selected grade row becomes a new outgoing item, copying quantity, unit
                ' price and discount percent; an empty selection adds nothing.
                For Each Produto In Lista_Produtos_Grade
                    Dim Mov As New Movimento_Item_Saida(Controlador_Movimento.Controlador_Itens)

                    Mov.Linha_Banco_Dados = Produto
                    Mov.Quantidade = Produto.Quantidade
                    Mov.Preco_Unitario = Produto.Preco_Unitario
                    Mov.Desconto_Percentual = Produto.Desconto_Percentual
                    Dim Novo_Mov = Mov
                    Controlador_Movimento.Controlador_Itens.Lista_Adiciona_Linha(Novo_Mov)

                Next
            End Sub
    End Sub

    Private Sub Valida_Classe_Imposto_Entrada_Produto()
        ' Filial-type transfers skip the check entirely.
        If Controlador_Movimento.Controlador_Saida_Transferencia.Linha.Tipo_Transferencia = Tipo_Transferencia.Filial.Ler_Codigo Then Exit Sub

        Dim Controlador_Operacao_Entrada As Classe_Operacoes

        ' The check runs only while the incoming operation is not yet loaded (Ordem = 0);
        ' otherwise the method does nothing.
        If Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Operacoes.Linha.Ordem = 0 Then
            Controlador_Operacao_Entrada = New Classe_Operacoes()
            ' The incoming operation is looked up by the Ordem_Operacao_Entrada stored on the
            ' outgoing transfer.
            Controlador_Operacao_Entrada.Acha1(Function(Operacao As Operacoes) Operacao.Ordem = Controlador_Movimento.Controlador_Saida_Transferencia.Linha.Ordem_Operacao_Entrada)

            'inclusão de nova linha para validar classe de imposto
            Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Itens.Nova_Linha()

            'carregar a classe de imposto a partir do movimento de saida, pois muita das vezes esta não carrega na tela de transferência
            Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Classe_Imposto_Entrada = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Classe_Imposto_Entrada

            'verifica se o Cliente fornecedor é Consumidor final para carregar estado e Inscricao de acordo com a filial
            If Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Cli_For.Linha.Ordem = 0 Then
                ' The destination branch is loaded only when Valor_Adicional is present and
                ' non-zero; otherwise the incoming client keeps whatever state it already has.
                If Controlador_Movimento.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Valor_Adicional IsNot Nothing AndAlso Controlador_Movimento.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Valor_Adicional <> 0 Then
                    Dim Filial As Integer = CType(Controlador_Movimento.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Valor_Adicional, Integer)
                    Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Cli_For.Acha1_Movimento_Ordem(Filial, False, False, 0, False, True)
                End If
            End If

            ' Any exception thrown here reaches the Catch in Localiza_Produto, which shows its
            ' message and rejects the product.
            Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Itens.Linha.Verifica_Classe_Imposto(Controlador_Movimento.Controlador_Entrada_Transferencia.Controlador_Cli_For.Linha.Estado, Controlador_Operacao_Entrada.Linha, Nothing)
        End If

    End Sub

    Private Sub UC_Movimento_Prod_Serv_Cabecalho_Transferencia_Mostrar_Foto_Prod_Serv(Ordem_Prod_Serv As Integer) Handles Me.Mostrar_Foto_Prod_Serv
        ' The photo is loaded through the transfer controller's own loader.
        Controlador_Movimento.Carrega_Foto_Produto_Transferencia(Ordem_Prod_Serv)
    End Sub

    Public Overrides Sub Mostrar_Series(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        'Botão de mostrar número de série não existe no movimento
    End Sub

    Public Overrides Sub Mostrar_Lotes(Item_Atual As Movimento_Item, Somente_Leitura As Boolean, Optional Objeto_Foco As FrameworkElement = Nothing)
        'Botão de mostrar número de lote não existe no movimento
    End Sub

    Protected Overrides Sub Editar_Prod_Serv(Linha As Movimento_Item)
        ' The cast requires outgoing items, matching those created in Exibir_Digita_Grade.
        _Tela_Pai.Editar_Prod_Serv(CType(Linha, Movimento_Item_Saida))
    End Sub

    Private Sub OnPesquisaAvancadaTerminou(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
        ' The flag is cleared before the early exits so a cancelled or empty search still ends the
        ' searching state.
        _Localizando = False
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        'Trata a pesquisa avançada
        Busca_ProdServ.Focus()
        ' Focus is placed on the search box before its text is set, then moved to the quantity
        ' field.
        Busca_ProdServ.Text = Entidade_Selecionada.Linha_Banco_Dados.Codigo
        Qtde.Focus()
        ' If the search box is left holding an error message after the code is set, focus goes
        ' back to it instead of staying on quantity.
        If Not String.IsNullOrEmpty(Busca_ProdServ.Mensagem_Erro) Then
            Busca_ProdServ.Focus()
        End If
    End Sub
#End Region

End Class
