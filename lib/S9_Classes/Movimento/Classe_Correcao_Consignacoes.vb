Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports Linha_Correcao = S9_Classes.Outros.Correcao_Erros.Correcao_Consignacoes.Detalhe.Correcao_ConsignacaoDetalhe
Imports Tipo_Movimento = S9_Classes.Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao

Namespace Outros.Correcao_Erros.Correcao_Consignacoes

    ''' <summary>
    ''' The consignment correction: the consignments of the party chosen, of outputs (Entrada_Saida Saida) or of
    ''' inputs (Entrada) as the consignment report tells them, each with its balance; no data links a return or a sale to
    ''' the consignment it settles, so the party's returns and sales of a product count against its oldest consignments.
    ''' Localizar reads them (all, or only those with a balance; those made in the period given) a page at a time;
    ''' Marcar_Corrigir marks those of the page still open; Concluir checks the marks and the operations the option chosen
    ''' needs and does what the option says with the marked ones: deletes their withdrawal of products (Opcao_Retirar),
    ''' writes their balance as the settlement does, what was informed as sold by the effectivation operation and the rest
    ''' by the return operation (Opcao_Retirar_Concluir), or concludes them keeping the movements they have, their
    ''' withdrawal lowered to what came back and was sold (Opcao_Retirar_Mantendo_Todas_Operacoes).
    ''' </summary>
    Public Class Classe_Correcao_Consignacoes
        Inherits BindableBase

        Private Const Qtde_Por_Pagina As Integer = 10

        Private _Entrada_Saida As Enumerador.Tipos_Operacao = Enumerador.Tipos_Operacao.Saida
        Private _Somente_Saldo_Aberto As Boolean
        Private _Opcao_Retirar As Boolean
        Private _Opcao_Retirar_Concluir As Boolean
        Private _Opcao_Retirar_Mantendo_Todas_Operacoes As Boolean
        Private _Detalhe As New ObservableCollection(Of Linha_Correcao)
        Private _Consignacoes As New List(Of Linha_Correcao)
        Private _Pagina_Atual As Integer
        Private _Ultima_Pagina As Boolean = True
        Private _Ordem_Cli_For As Integer
        Private _Lado As Enumerador.Tipos_Operacao

        Public Property Entrada_Saida As Enumerador.Tipos_Operacao
            Get
                Return _Entrada_Saida
            End Get
            Set(value As Enumerador.Tipos_Operacao)
                SetProperty(_Entrada_Saida, value)
            End Set
        End Property

        Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public ReadOnly Property Opcoes As New Classe_Correcao_Consignacoes_Opcoes

        ''' <summary>The period of the consignments listed (the date of their withdrawal); either end may be left open.</summary>
        Public Property Data_Inicial As Date?
        Public Property Data_Final As Date?

        Public Property Somente_Saldo_Aberto As Boolean
            Get
                Return _Somente_Saldo_Aberto
            End Get
            Set(value As Boolean)
                SetProperty(_Somente_Saldo_Aberto, value)
            End Set
        End Property

        ''' <summary>Excluir Retirada de Produtos.</summary>
        Public Property Opcao_Retirar As Boolean
            Get
                Return _Opcao_Retirar
            End Get
            Set(value As Boolean)
                SetProperty(_Opcao_Retirar, value)
            End Set
        End Property

        ''' <summary>Concluir Marcados: what the marked consignments still hold leaves them through the effectivation and return operations.</summary>
        Public Property Opcao_Retirar_Concluir As Boolean
            Get
                Return _Opcao_Retirar_Concluir
            End Get
            Set(value As Boolean)
                SetProperty(_Opcao_Retirar_Concluir, value)
            End Set
        End Property

        ''' <summary>Concluir Marcados Mantendo Operações.</summary>
        Public Property Opcao_Retirar_Mantendo_Todas_Operacoes As Boolean
            Get
                Return _Opcao_Retirar_Mantendo_Todas_Operacoes
            End Get
            Set(value As Boolean)
                SetProperty(_Opcao_Retirar_Mantendo_Todas_Operacoes, value)
            End Set
        End Property

        ''' <summary>The consignments of the page shown.</summary>
        Public Property Detalhe As ObservableCollection(Of Linha_Correcao)
            Get
                Return _Detalhe
            End Get
            Set(value As ObservableCollection(Of Linha_Correcao))
                SetProperty(_Detalhe, value)
            End Set
        End Property

        Public ReadOnly Property Pagina_Atual As Integer
            Get
                Return _Pagina_Atual
            End Get
        End Property

        Public ReadOnly Property Ultima_Pagina As Boolean
            Get
                Return _Ultima_Pagina
            End Get
        End Property

        ''' <summary>Reads the party's consignments anew (Recomecar) and shows the page asked.</summary>
        Public Async Function Localizar(Pagina As Integer, Recomecar As Boolean) As Task
            If Recomecar Then
                Dim Cli_For = Classe_Consignacao_Configuracoes.Ordem(Detalhe_Cli_For)
                If Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente", "O campo 'Cliente' deve ser preenchido.")
                Dim Lado = Entrada_Saida, Somente_Aberto = Somente_Saldo_Aberto, Inicio = Data_Inicial, Fim = Data_Final
                _Consignacoes = Await Task.Run(Function() Ler_Consignacoes(Lado, Cli_For, Somente_Aberto, Inicio, Fim))
                _Ordem_Cli_For = Cli_For
                _Lado = Lado
            End If
            Dim Paginas = Math.Max(1, CInt(Math.Ceiling(_Consignacoes.Count / Qtde_Por_Pagina)))
            Pagina = Math.Min(Math.Max(Pagina, 1), Paginas)
            Detalhe = New ObservableCollection(Of Linha_Correcao)(_Consignacoes.Skip((Pagina - 1) * Qtde_Por_Pagina).Take(Qtde_Por_Pagina))
            _Pagina_Atual = Pagina
            _Ultima_Pagina = Pagina >= Paginas
            Envia_Propriedade_Alterada("Pagina_Atual")
            Envia_Propriedade_Alterada("Ultima_Pagina")
        End Function

        Private Shared Function Ler_Consignacoes(Lado As Enumerador.Tipos_Operacao, Cli_For As Integer, Somente_Aberto As Boolean, Inicio As Date?, Fim As Date?) As List(Of Linha_Correcao)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Classe_Consignacoes_Relatorios.Movimentos_Consignacao(Contexto.Set(Of Movimento)(), Lado) On I.Ordem_Movimento Equals M.Ordem
                             Where Not I.Linha_Excluida AndAlso Not M.Apagado AndAlso M.Ordem_Cli_For = Cli_For AndAlso I.Ordem_Prod_Serv IsNot Nothing
                             Select M.Ordem, M.Sequencia, M.Data, M.Entrada_Saida, Tipo_Da_Operacao = M.Tipo_Operacao, I.Ordem_Prod_Serv, I.Ordem_Cor, I.Ordem_Tamanho, I.Ordem_Edicao,
                                    I.Codigo, I.Nome, I.Quantidade, I.Preco_Unitario).ToList()
                Dim Movimentos = Lidos.Select(Function(L) (L:=L, Tipo:=Classe_Consignacoes_Relatorios.Tipo_Movimento(Lado, L.Entrada_Saida, L.Tipo_Da_Operacao))).ToList()
                Dim Consignados = Movimentos.Where(Function(X) X.Tipo = Tipo_Movimento.Consignacao).Select(
                    Function(X) New Linha_Consignacao_Relatorio With {
                        .Ordem_Cli_For = Cli_For, .Ordem_Prod_Serv = X.L.Ordem_Prod_Serv.Value, .Ordem_Cor = X.L.Ordem_Cor, .Ordem_Tamanho = X.L.Ordem_Tamanho,
                        .Ordem_Edicao = X.L.Ordem_Edicao, .Sequencia = X.L.Sequencia, .Ordem_Movimento = X.L.Ordem, .Data = X.L.Data, .Codigo = X.L.Codigo, .Produto = X.L.Nome,
                        .Preco_Unitario = X.L.Preco_Unitario, .Enviado = X.L.Quantidade})
                Dim Acertos = Movimentos.Where(Function(X) X.Tipo = Tipo_Movimento.Devolucao OrElse X.Tipo = Tipo_Movimento.Venda).Select(
                    Function(X) (Cli_For, X.L.Ordem_Prod_Serv.Value, X.L.Ordem_Cor, X.L.Ordem_Tamanho, X.L.Ordem_Edicao, If(X.L.Data, Date.MaxValue), X.Tipo, X.L.Quantidade))
                Return Montar_Consignacoes(Consignados, Acertos, Somente_Aberto, Inicio, Fim)
            End Using
        End Function

        ''' <summary>
        ''' The consigned products settled oldest first by the returns and sales given, gathered by consignment (oldest
        ''' first); only those still holding a balance when Somente_Aberto, and those of the period from Inicio to Fim (days,
        ''' either left open).
        ''' </summary>
        Public Shared Function Montar_Consignacoes(Consignados As IEnumerable(Of Linha_Consignacao_Relatorio),
                                                   Acertos As IEnumerable(Of (Ordem_Cli_For As Integer, Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer, Ordem_Edicao As Integer,
                                                                              Data As Date, Tipo As Tipo_Movimento, Quantidade As Decimal)),
                                                   Somente_Aberto As Boolean, Optional Inicio As Date? = Nothing, Optional Fim As Date? = Nothing) As List(Of Linha_Correcao)
            Dim Linhas = Consignados.ToList()
            Classe_Consignacoes_Relatorios.Consignacoes_Abertas(Linhas, Acertos)
            Dim Lista = Linhas.GroupBy(Function(L) New With {Key L.Sequencia, Key L.Data}).OrderBy(Function(G) G.Key.Data).ThenBy(Function(G) G.Key.Sequencia).
                Select(Function(G) New Linha_Correcao With {.Sequencia = G.Key.Sequencia, .Data = G.Key.Data, .Ordem_Movimento = G.First().Ordem_Movimento, .Itens = G.ToList()}).ToList()
            For Each Consignacao In Lista
                Consignacao.Calcular_Saldo_Consignacoes_Abertas()
            Next
            Return Lista.Where(Function(C) (Not Somente_Aberto OrElse C.Saldo > 0) AndAlso
                                   (Not Inicio.HasValue OrElse C.Data >= Inicio.Value.Date) AndAlso (Not Fim.HasValue OrElse C.Data < Fim.Value.Date.AddDays(1))).ToList()
        End Function

        ''' <summary>Marks the consignments of the page that still hold a balance.</summary>
        Public Sub Marcar_Corrigir()
            For Each Consignacao In Detalhe.Where(Function(C) C.Saldo > 0)
                Consignacao.Marcado = True
            Next
        End Sub

        ''' <summary>
        ''' Concluding the marked consignments that still hold a balance needs the effectivation and return operations: the
        ''' refusal of the first one missing (Nothing when none is), which Concluir throws; a quantity typed on a line, before
        ''' the operations are chosen, only checks it.
        ''' </summary>
        Public Function Verificar_Obrigatoriedade_Operacoes() As Campo_Obrigatorio_Branco
            If Not Opcao_Retirar_Concluir OrElse Not _Consignacoes.Any(Function(C) C.Marcado AndAlso C.Saldo > 0) Then Return Nothing
            If Classe_Consignacao_Configuracoes.Ordem(Opcoes.Detalhe_Operacao_Efetivacao) = 0 Then
                Return New Campo_Obrigatorio_Branco("Operação Efetivação", "O campo 'Operação Efetivação' deve ser preenchido.")
            End If
            If Classe_Consignacao_Configuracoes.Ordem(Opcoes.Detalhe_Operacao_Devolucao) = 0 Then
                Return New Campo_Obrigatorio_Branco("Operação Devolução", "O campo 'Operação Devolução' deve ser preenchido.")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Checks that consignments are marked, that an option was chosen and that it has its operations, does what the
        ''' option says with the marked consignments and reads them again: Opcao_Retirar deletes their withdrawals of
        ''' products (each movement with what its save wrote); Opcao_Retirar_Mantendo_Todas_Operacoes lowers each
        ''' withdrawal's products by the balance they held when read, keeping every movement; Opcao_Retirar_Concluir
        ''' writes the effectivation and return of their balance (Itens_Conclusao) through the settlement's writer,
        ''' effected in stock as the settlement's settings of the side say.
        ''' </summary>
        Public Async Function Concluir() As Task
            If Not _Consignacoes.Any(Function(C) C.Marcado) Then Throw New Campo_Incorreto("Marcar", "Nenhuma consignação foi marcada.")
            If Not (Opcao_Retirar OrElse Opcao_Retirar_Concluir OrElse Opcao_Retirar_Mantendo_Todas_Operacoes) Then
                Throw New Campo_Obrigatorio_Branco("Opção", "Escolha o que fazer com as consignações marcadas.")
            End If
            Dim Falta = Verificar_Obrigatoriedade_Operacoes()
            If Falta IsNot Nothing Then Throw Falta
            Dim Marcadas = _Consignacoes.Where(Function(C) C.Marcado).ToList()
            If Opcao_Retirar OrElse Opcao_Retirar_Mantendo_Todas_Operacoes Then
                For Each Consignacao In Marcadas
                    Dim Retirada As Classe_Movimento = If(_Lado = Enumerador.Tipos_Operacao.Entrada, New Classe_Movimento_Entrada_Tela_Entrada, CType(New Classe_Movimento_Saida_Tela_Saida, Classe_Movimento))
                    If Not Retirada.Acha1(CLng(Consignacao.Ordem_Movimento)) Then Continue For
                    If Opcao_Retirar Then
                        Retirada.Apagar_Linha()
                    Else
                        Retirar_Saldo(Retirada.Controlador_Itens, Consignacao.Itens_Conclusao())
                        Retirada.Calcula_Campos_Totalizadores(Nothing)
                        Retirada.Gravar()
                    End If
                Next
                Await Localizar(_Pagina_Atual, True)
                Exit Function
            End If
            Dim Itens = Marcadas.SelectMany(Function(C) C.Itens_Conclusao()).ToList()
            If Itens.Count = 0 Then Exit Function
            Dim Configuracoes As New Classe_Consignacao_Configuracoes(_Lado)
            Dim Operacoes As New Dictionary(Of Classe_Consignacao.Documento_Acerto, (Ordem As Integer, Campo As String, Efetivar As Boolean)) From {
                {Classe_Consignacao.Documento_Acerto.Efetivacao, (Classe_Consignacao_Configuracoes.Ordem(Opcoes.Detalhe_Operacao_Efetivacao), "Operação Efetivação", Configuracoes.EFETIVAR_COMPRA_VENDA)},
                {Classe_Consignacao.Documento_Acerto.Devolucao, (Classe_Consignacao_Configuracoes.Ordem(Opcoes.Detalhe_Operacao_Devolucao), "Operação Devolução", Configuracoes.EFETIVAR_DEVOLUCAO)}}
            Classe_Consignacao.Gravar_Acerto(_Lado, _Ordem_Cli_For, Date.Today, Itens, Operacoes, 0)
            Await Localizar(_Pagina_Atual, True)
        End Function

        ''' <summary>
        ''' Takes out of a withdrawal's items the balance each product held (Saldos: Quantidade_Saldo, by product, colour, size
        ''' and edition), the first items first, so that the withdrawal leaves only what came back and was sold; an item
        ''' counting in the stock keeps counting its new quantity, and one left with nothing leaves the withdrawal.
        ''' </summary>
        Public Shared Sub Retirar_Saldo(Itens As Classe_Movimento_Item, Saldos As IEnumerable(Of Consignacao_AcertoDetalhe))
            For Each Saldo In Saldos
                Dim Resta = Saldo.Quantidade_Saldo
                For Each Item In Itens.Lista_Sem_Excluidos.Where(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv = Saldo.Ordem_Prod_Serv AndAlso I.Linha_Banco_Dados.Ordem_Cor = Saldo.Ordem_Cor AndAlso
                                                  I.Linha_Banco_Dados.Ordem_Tamanho = Saldo.Ordem_Tamanho AndAlso I.Linha_Banco_Dados.Ordem_Edicao = Saldo.Ordem_Edicao)
                    Dim Parte = Math.Min(Resta, Item.Quantidade)
                    Item.Quantidade -= Parte
                    If Item.Linha_Banco_Dados.Estoque_Efetivado <> 0 Then Item.Linha_Banco_Dados.Estoque_Efetivado = Item.Quantidade
                    If Item.Quantidade = 0 Then Itens.Marca_Linha_Excluida(Item)
                    Resta -= Parte
                    If Resta <= 0 Then Exit For
                Next
            Next
        End Sub

    End Class

End Namespace
