Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The purchase orders made from the customer orders: Consulta_Encomendas lists the pending orders
''' of a branch (and supplier) not yet in a purchase order; Gera_Pedidos_Compra makes, for the orders
''' selected, one purchase order per supplier (an entry of the operation of the settings, priced by
''' the price table of the settings or the product's last cost) and links each order to it. The
''' orders made (Lista_Movimento_Encomenda) may be printed (Abrir_Relatorio_Pedidos_Gerados) or
''' e-mailed to their suppliers (Validar_Email, Enviar_Email).
''' </summary>
Public Class Classe_Movimento_Encomendas_Pedido_Compra
    Inherits BindableBase

    Public Event Pesquisa_Concluida()
    Public Event Gravacao_Concluida()
    Public Event Processo_Envio_Email_Concluido()

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Private _Controlador_Encomenda As Classe_Movimento_Encomendas
    ''' <summary>The orders listed (Lista: View_Encomendas, marked Selecionada by the screen).</summary>
    Public ReadOnly Property Controlador_Encomenda As Classe_Movimento_Encomendas
        Get
            If _Controlador_Encomenda Is Nothing Then _Controlador_Encomenda = New Classe_Movimento_Encomendas
            Return _Controlador_Encomenda
        End Get
    End Property

    ''' <summary>The settings of the orders (Controlador_Encomenda's: what is set here is what the orders read).</summary>
    Public ReadOnly Property Controlador_Configuracoes As Classe_Movimento_Encomendas_Configuracoes
        Get
            Return Controlador_Encomenda.Controlador_Configuracao
        End Get
    End Property

    ''' <summary>The purchase orders made by the last Gera_Pedidos_Compra.</summary>
    Public Property Lista_Movimento_Encomenda As New List(Of Classe_Movimento_Entrada_Tela_Entrada)

#Region "Consulta e geração"
    ''' <summary>Lists the branch's (and supplier's) pending orders not yet in a purchase order nor covered by their stock; Pesquisa_Concluida tells the screen.</summary>
    Public Sub Consulta_Encomendas()
        With Controlador_Encomenda
            .Detalhe_Filial_Busca.Valor_Salvar = Detalhe_Filial.Valor_Salvar
            .Detalhe_Fornecedor_Busca.Valor_Salvar = Detalhe_Fornecedor.Valor_Salvar
            .Situacao_Busca = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
            .Somente_Sem_Pedido_Busca = True
            .Executa_Pesquisa(Nothing, 1, True, Sem_Evento:=True)
        End With
        RaiseEvent Pesquisa_Concluida()
    End Sub

    ''' <summary>The orders of the list the screen marked.</summary>
    Public Function Procura_Encomendas_Selecionadas() As List(Of View_Encomendas)
        If Controlador_Encomenda.Lista Is Nothing Then Return New List(Of View_Encomendas)
        Return Controlador_Encomenda.Lista.OfType(Of View_Encomendas)().Where(Function(E) E.Selecionada).ToList()
    End Function

    ''' <summary>The purchase orders' operation must be set, and each order selected must name its supplier.</summary>
    Public Sub Valida_Pedidos_Compra()
        If Controlador_Configuracoes.ORDEM_MOVIMENTO_PEDIDO_COMPRA = 0 Then Throw New Campo_Obrigatorio_Branco("Operacao", "Informe a operação de entrada dos pedidos de compra nas configurações.")
        Dim Sem_Fornecedor = Procura_Encomendas_Selecionadas().FirstOrDefault(Function(E) String.IsNullOrEmpty(E.Codigo_Fornecedor))
        If Sem_Fornecedor IsNot Nothing Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "A encomenda " & Sem_Fornecedor.Sequencia & " não tem fornecedor.")
    End Sub

    ''' <summary>
    ''' Makes the purchase orders of the orders given (one per supplier) off the screen's thread; each order
    ''' shows the number of its purchase order. Gravacao_Concluida tells the screen.
    ''' </summary>
    Public Async Function Gera_Pedidos_Compra(Dispatcher As Object, Encomendas As List(Of View_Encomendas)) As Task
        Dim Ordens = Encomendas.Select(Function(E) E.Ordem).ToList()
        Dim Operacao = Controlador_Configuracoes.ORDEM_MOVIMENTO_PEDIDO_COMPRA
        Dim Tabela = Controlador_Configuracoes.Tabela_Preco_Selecionada
        Dim Lidas As List(Of Encomendas) = Nothing
        Lista_Movimento_Encomenda = Await Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Lidas = Contexto.Set(Of Encomendas)().AsNoTracking().Where(Function(E) Ordens.Contains(E.Ordem)).ToList()
                End Using
                Return Gerar_Pedidos_Compra(Lidas, Operacao, Tabela)
            End Function)
        For Each Encomenda In Encomendas
            Dim Ordem = Encomenda.Ordem
            Dim Ordem_Pedido = Lidas.Where(Function(E) E.Ordem = Ordem).Select(Function(E) E.Ordem_Movimento_Pedido).FirstOrDefault()
            Dim Pedido = Lista_Movimento_Encomenda.FirstOrDefault(Function(P) P.Linha.Ordem = Ordem_Pedido)
            If Pedido IsNot Nothing Then Encomenda.Sequencia_Movimento_Pedido = Pedido.Linha.Sequencia
        Next
        RaiseEvent Gravacao_Concluida()
    End Function

    ''' <summary>
    ''' Makes one purchase order (an entry of the operation given) per supplier of the orders, with an item per
    ''' order (product, colour, size, quantity; priced by the price table given or, with none, the product's last
    ''' cost in the branch), writes it and links the orders to it.
    ''' </summary>
    Public Shared Function Gerar_Pedidos_Compra(Encomendas As IEnumerable(Of Encomendas), Ordem_Operacao As Integer, Ordem_Tabela_Preco As Integer) As List(Of Classe_Movimento_Entrada_Tela_Entrada)
        Dim Pedidos As New List(Of Classe_Movimento_Entrada_Tela_Entrada)
        For Each Grupo In Agrupar_Por_Fornecedor(Encomendas)
            Dim Pedido As New Classe_Movimento_Entrada_Tela_Entrada
            Pedido.Nova_Linha()
            Pedido.Linha.Ordem_Filial = Grupo.First().Ordem_Filial
            Pedido.Inicia_Cli_For(Grupo.Key)
            If Ordem_Operacao <> 0 Then Pedido.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each Encomenda In Grupo
                    Dim Ordem_Prod_Serv = Encomenda.Ordem_Prod_Serv, Filial = Encomenda.Ordem_Filial
                    Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().First(Function(P) P.Ordem = Ordem_Prod_Serv)
                    Dim Preco = If(Ordem_Tabela_Preco = 0,
                        Contexto.Set(Of Prod_Serv_Filial)().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Filial = Filial).Select(Function(P) CType(P.Preco_Custo, Decimal?)).FirstOrDefault(),
                        Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Tabela_Preco = Ordem_Tabela_Preco).Select(Function(P) CType(P.Preco, Decimal?)).FirstOrDefault())
                    Dim Item = Pedido.Controlador_Itens.Instanciar_Linha()
                    With Item.Linha_Banco_Dados
                        .Ordem_Prod_Serv = Produto.Ordem
                        .Codigo = Produto.Codigo
                        .Nome = Produto.Nome
                        .Tipo = Produto.Tipo
                        .Ordem_Cor = Encomenda.Ordem_Cor
                        .Ordem_Tamanho = Encomenda.Ordem_Tamanho
                        .Ordem_Tabela_Preco = Ordem_Tabela_Preco
                    End With
                    Item.Controlador_Movimento_Item = Pedido.Controlador_Itens
                    Item.Preco_Unitario = If(Preco, 0D)
                    Item.Quantidade = Encomenda.Quantidade - If(Encomenda.Reservado, Encomenda.Quantidade_Disponivel, 0D)
                    Pedido.Controlador_Itens.Lista_Adiciona_Linha(Item)
                Next
            End Using
            Pedido.Calcula_Campos_Totalizadores(Nothing)
            Pedido.Gravar()
            For Each Encomenda In Grupo
                Encomenda.Ordem_Movimento_Pedido = Pedido.Linha.Ordem
            Next
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Ordens = Grupo.Select(Function(E) E.Ordem).ToList()
                For Each Gravada In Contexto.Set(Of Encomendas)().Where(Function(E) Ordens.Contains(E.Ordem)).ToList()
                    Gravada.Ordem_Movimento_Pedido = Pedido.Linha.Ordem
                    Gravada.Data_Pedido_Fornecedor = Date.Today
                Next
                Contexto.SaveChanges()
            End Using
            Pedidos.Add(Pedido)
        Next
        Return Pedidos
    End Function

    ''' <summary>The orders with a supplier and something the stock reserved for them does not cover, grouped by supplier (the key is its Ordem).</summary>
    Public Shared Function Agrupar_Por_Fornecedor(Encomendas As IEnumerable(Of Encomendas)) As List(Of IGrouping(Of Integer, Encomendas))
        Return Encomendas.Where(Function(E) E.Ordem_Fornecedor <> 0 AndAlso Not (E.Reservado AndAlso E.Quantidade_Disponivel >= E.Quantidade)).GroupBy(Function(E) E.Ordem_Fornecedor).ToList()
    End Function
#End Region

#Region "Relatório"
    ''' <summary>Prints the purchase orders made: each item with its supplier, product, quantity and price.</summary>
    Public Sub Abrir_Relatorio_Pedidos_Gerados()
        If Lista_Movimento_Encomenda.Count = 0 Then Throw New Campo_Incorreto("Pedido", "Nenhum pedido de compra foi gerado.")
        Dim Linhas = Lista_Movimento_Encomenda.SelectMany(Function(P) P.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) New With {
            .Pedido = P.Linha.Sequencia, .Fornecedor = P.Controlador_Cli_For.Linha.Nome, .Codigo = I.Linha_Banco_Dados.Codigo, .Produto = I.Linha_Banco_Dados.Nome,
            .Quantidade = I.Quantidade, .Preco = I.Preco_Unitario, .Total = I.Preco_Total_Com_Desconto})).ToList()
        Dim Layout As New Modelo_Relatorio("Pedidos de Compra Gerados")
        Layout.Coluna("Pedido", "Pedido").Coluna("Fornecedor", "Fornecedor").Coluna("Codigo", "Código").Coluna("Produto", "Produto").
            Coluna("Quantidade", "Qtde.", "N3").Coluna("Preco", "Preço", "N2").Coluna("Total", "Total", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Abrir(Linhas, Layout)
    End Sub
#End Region

#Region "E-mail"
    Private _Permissoes_Email As Permissoes_Email
    ''' <summary>The current employee's e-mail permissions on the purchase orders.</summary>
    Public ReadOnly Property Permissoes_Email As Permissoes_Email
        Get
            If _Permissoes_Email Is Nothing Then _Permissoes_Email = New Permissoes_Email("Encomenda_Pedido_Compra", If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            Return _Permissoes_Email
        End Get
    End Property

    ''' <summary>The e-mail server settings the orders go with (0: the first there is).</summary>
    Public Property Ordem_Configuracao_Email As Integer
    ''' <summary>The layout of the orders' e-mail (0: the default one of the orders' kind).</summary>
    Public Property Ordem_Configuracao_Email_Layout As Integer

    ''' <summary>The e-mail as it is built, shown before it is sent.</summary>
    Public ReadOnly Property Email_Enviado As New Classe_Email_Envio_Detalhado

    ''' <summary>The e-mail settings and layout must exist; the message is built from the layout.</summary>
    Public Sub Validar_Email()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            If Ordem_Configuracao_Email = 0 Then Ordem_Configuracao_Email = Contexto.Set(Of Configuracoes_Email)().OrderBy(Function(C) C.Ordem).Select(Function(C) C.Ordem).FirstOrDefault()
            If Ordem_Configuracao_Email = 0 Then Throw New Campo_Obrigatorio_Branco("Configuração de E-mail", "Não há configuração de e-mail cadastrada.")
            Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Enumerador.Tipo_Tela_Email.Movimento_Encomenda)
            If Layout Is Nothing Then Throw New Campo_Obrigatorio_Branco("Layout de E-mail", "Não há layout de e-mail das encomendas cadastrado.")
            Ordem_Configuracao_Email_Layout = Layout.Ordem
            Email_Enviado.Ordem_Configuracao_Email = Ordem_Configuracao_Email
            _Assunto = If(Layout.Assunto, "Pedido de compra")
            _Cabecalho = Layout.Texto_cabecalho
            _Rodape = Layout.Texto_rodape
            ' The message shown before sending is the first order's; each supplier gets its own order's.
            Email_Enviado.Carrega_Mensagem_Email_Com_Imagem(Mensagem_Html(Lista_Movimento_Encomenda.FirstOrDefault()))
        End Using
    End Sub

    Private _Assunto As String = "Pedido de compra"
    Private _Cabecalho, _Rodape As String

    ''' <summary>The message of one purchase order: the layout's header, the order's items and the layout's footer.</summary>
    Public Function Mensagem_Html(Pedido As Classe_Movimento_Entrada_Tela_Entrada) As String
        Dim Texto As New Text.StringBuilder("<html><body>")
        Texto.Append("<p>").Append(Net.WebUtility.HtmlEncode(If(_Cabecalho, ""))).Append("</p><table>")
        If Pedido IsNot Nothing Then
            For Each Item In Pedido.Controlador_Itens.Lista_Sem_Excluidos
                Texto.Append("<tr><td>").Append(Net.WebUtility.HtmlEncode(If(Item.Linha_Banco_Dados.Codigo, ""))).Append("</td><td>").
                    Append(Net.WebUtility.HtmlEncode(If(Item.Linha_Banco_Dados.Nome, ""))).Append("</td><td>").Append(Item.Quantidade.ToString("0.###")).Append("</td></tr>")
            Next
        End If
        Texto.Append("</table><p>").Append(Net.WebUtility.HtmlEncode(If(_Rodape, ""))).Append("</p></body></html>")
        Return Texto.ToString()
    End Function

    ''' <summary>What stopped the last sending (Nothing when every message went); read when Processo_Envio_Email_Concluido is told.</summary>
    Public Property Erro_Envio_Email As Exception

    ''' <summary>
    ''' Sends each purchase order, in a message of its own, to its supplier (its first e-mail), off the screen's thread;
    ''' Processo_Envio_Email_Concluido tells the screen when done, Erro_Envio_Email what stopped it.
    ''' </summary>
    Public Sub Enviar_Email()
        Dim Ordem_Config = Ordem_Configuracao_Email
        Dim Mensagens = Lista_Movimento_Encomenda.Select(Function(P) New With {.Destino = P.Controlador_Cli_For.Retorna_Um_Email, .Html = Mensagem_Html(P)}).
            Where(Function(M) Not String.IsNullOrEmpty(M.Destino)).ToList()
        Erro_Envio_Email = Nothing
        ' The end is told on the screen's thread (the screens close their wait indicator).
        Dim Tela = Threading.SynchronizationContext.Current
        Task.Run(Sub()
                     Try
                         Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                             Dim Config = Contexto.Set(Of Configuracoes_Email)().AsNoTracking().First(Function(C) C.Ordem = Ordem_Config)
                             For Each Envio In Mensagens
                                 Using Cliente = Classe_Configuracoes_Email.Cliente_Smtp(Config), Mensagem = Classe_Configuracoes_Email.Nova_Mensagem(Config, Envio.Destino, _Assunto, Envio.Html)
                                     Mensagem.IsBodyHtml = True
                                     Classe_Configuracoes_Email.Enviar(Config, Cliente, Mensagem)
                                 End Using
                             Next
                         End Using
                     Catch ex As Exception
                         Erro_Envio_Email = ex
                     Finally
                         If Tela Is Nothing Then
                             RaiseEvent Processo_Envio_Email_Concluido()
                         Else
                             Tela.Post(Sub(Estado) RaiseEvent Processo_Envio_Email_Concluido(), Nothing)
                         End If
                     End Try
                 End Sub)
    End Sub
#End Region

End Class
