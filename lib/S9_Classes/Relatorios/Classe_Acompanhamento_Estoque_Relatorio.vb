Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Follow-up of the third-party stock of a branch (required): per product, what was in third-party stock before the
''' period (Data_Inicial to Data_Final), what went in and came out of it in the period and what is left at its end,
''' counting the items that moved the stock of the movements whose operation is of a third-party kind, for the side
''' chosen (Tipo_Relatorio):
''' - our goods in the hands of others: consigned (Consignado, Consignado_Aberto, Saida_Consignacao,
'''   Saida_Cessao_Tecnica, Remessas_Consig), lent (Emprestimo), on trial (Condicional_de_Saída) or sent for repair
'''   (Envio_Manutencao) by an exit go in; returned by an entry (Devolucao_Consignacao, Entrada_Devolucao_Consignacao,
'''   Devolucao_Consignado) or sold while consigned (Venda_Consignado) come out;
''' - the goods of others in our hands: received by an entry in consignment, on loan or by technical cession
'''   (Consignado, Emprestimo, Entrada_Cessao_Tecnica) go in; bought (Compra_Consignado) or returned by an exit
'''   (Saida_Devolucao_Consignacao, DEVOLUCAO_CONSIGNACAO, Devolucao_Consignado) come out.
''' Of the third party (Detalhe_Fornecedor, customer or supplier), product and classification filters chosen (all when
''' none); only the products whose final balance is below Valor_Estoque with Saldo_Menor; the supplier's code chosen
''' printed instead of the product's with Trocar_Codigo (Corporate). Pesquisar_Acompanhamento reads them (Lista);
''' Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Acompanhamento_Estoque_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Por_Nome As String = "Nome"
    Public Const Por_Codigo As String = "Código"

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The movements that put goods in third-party stock and take them out of it, by side, as "E|kind" or "S|kind".</summary>
    Private Shared ReadOnly Entram_Terceiros As String() = Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Consignado, Enumerador.Operacao_Saida.Consignado_Aberto,
        Enumerador.Operacao_Saida.Saida_Consignacao, Enumerador.Operacao_Saida.Saida_Cessao_Tecnica, Enumerador.Operacao_Saida.Remessas_Consig, Enumerador.Operacao_Saida.Emprestimo,
        Enumerador.Operacao_Saida.Condicional_de_Saída, Enumerador.Operacao_Saida.Envio_Manutencao)
    Private Shared ReadOnly Saem_Terceiros As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Devolucao_Consignacao,
        Enumerador.Operacao_Entrada.Entrada_Devolucao_Consignacao, Enumerador.Operacao_Entrada.Devolucao_Consignado).
        Concat(Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Venda_Consignado)).ToArray()
    Private Shared ReadOnly Entram_Nosso_Poder As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Consignado,
        Enumerador.Operacao_Entrada.Emprestimo, Enumerador.Operacao_Entrada.Entrada_Cessao_Tecnica)
    Private Shared ReadOnly Saem_Nosso_Poder As String() = Chaves(Enumerador.Tipos_Operacao.Entrada, Enumerador.Operacao_Entrada.Compra_Consignado).
        Concat(Chaves(Enumerador.Tipos_Operacao.Saida, Enumerador.Operacao_Saida.Saida_Devolucao_Consignacao, Enumerador.Operacao_Saida.DEVOLUCAO_CONSIGNACAO,
                      Enumerador.Operacao_Saida.Devolucao_Consignado)).ToArray()

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The third party (customer or supplier) whose movements are counted.</summary>
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public ReadOnly Property Lista_Tipos As Lista_Combo = Ex_Enumeradores.Listar(Of Tipo_Relatorio_Acompanhamento_Estoque)(Nothing)
    Public Property Tipo_Relatorio As Tipo_Relatorio_Acompanhamento_Estoque = Tipo_Relatorio_Acompanhamento_Estoque.Em_Poder_De_Terceiros
    Public ReadOnly Property Lista_Ordem As String() = {Por_Nome, Por_Codigo}
    Public Property Ordem As String = Por_Nome

    ''' <summary>Only the products whose final balance is below Valor_Estoque.</summary>
    Public Property Saldo_Menor As Boolean
    Public Property Valor_Estoque As Decimal

    ''' <summary>The supplier's code chosen (Codigo_Troca) is printed instead of the product's code (Corporate).</summary>
    Public Property Trocar_Codigo As Boolean
    Public Property Codigo_Troca As Codigo_Fornecedor_Pedido
    Public ReadOnly Property Origem_Produto As List(Of Codigo_Fornecedor_Pedido) =
        Enumerable.Range(1, 6).Select(Function(N) New Codigo_Fornecedor_Pedido With {.Numero = N, .Nome_Tipo = "Código do Fornecedor " & N}).ToList()

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Acompanhamento_Estoque)

    Private Shared Function Chaves(Lado As Enumerador.Tipos_Operacao, ParamArray Tipos As [Enum]()) As String()
        Return Tipos.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(Lado)) & "|" & CStr(Ex_Enumeradores.Ler_Codigo(T))).ToArray()
    End Function

    ''' <summary>1 when a movement of that direction ("E"/"S") and kind of operation puts goods in the side's stock, -1 when it takes them out, 0 when it is not of the side.</summary>
    Private Shared Function Sentido(Tipo As Tipo_Relatorio_Acompanhamento_Estoque, Entrada_Saida As String, Tipo_Operacao As String) As Integer
        Dim Chave = Entrada_Saida & "|" & Tipo_Operacao
        Dim De_Terceiros = Tipo = Tipo_Relatorio_Acompanhamento_Estoque.De_Terceiros
        If If(De_Terceiros, Entram_Nosso_Poder, Entram_Terceiros).Contains(Chave) Then Return 1
        If If(De_Terceiros, Saem_Nosso_Poder, Saem_Terceiros).Contains(Chave) Then Return -1
        Return 0
    End Function

    ''' <summary>
    ''' The products' lines of the side chosen out of the movements given (each item with its product, date, direction,
    ''' kind of operation and quantity): the balance before Inicio, what went in and came out up to Fim, and the final
    ''' balance; products with nothing in it nor moved are left out, and with Saldo_Menor_Que those not below it; by name
    ''' or code.
    ''' </summary>
    Public Shared Function Acompanhamento(Movimentos As IEnumerable(Of (Ordem_Prod_Serv As Integer, Codigo As String, Produto As String, Data As Date, Entrada_Saida As String, Tipo_Operacao As String, Quantidade As Decimal)),
                                          Tipo As Tipo_Relatorio_Acompanhamento_Estoque, Inicio As Date, Fim As Date, Saldo_Menor_Que As Decimal?, Ordem As String) As List(Of Linha_Acompanhamento_Estoque)
        Dim Depois_Fim = Fim.Date.AddDays(1)
        Dim Linhas = Movimentos.Select(Function(M) (M:=M, Sentido:=Sentido(Tipo, M.Entrada_Saida, M.Tipo_Operacao))).
            Where(Function(X) X.Sentido <> 0 AndAlso X.M.Data < Depois_Fim).
            GroupBy(Function(X) X.M.Ordem_Prod_Serv).
            Select(Function(G)
                       Dim No_Periodo = G.Where(Function(X) X.M.Data >= Inicio.Date).ToList()
                       Dim Linha As New Linha_Acompanhamento_Estoque With {
                           .Codigo = G.First().M.Codigo, .Produto = G.First().M.Produto,
                           .Saldo_Inicial = G.Where(Function(X) X.M.Data < Inicio.Date).Sum(Function(X) X.Sentido * X.M.Quantidade),
                           .Entradas = No_Periodo.Where(Function(X) X.Sentido > 0).Sum(Function(X) X.M.Quantidade),
                           .Saidas = No_Periodo.Where(Function(X) X.Sentido < 0).Sum(Function(X) X.M.Quantidade)}
                       Linha.Saldo_Final = Linha.Saldo_Inicial + Linha.Entradas - Linha.Saidas
                       Return Linha
                   End Function).
            Where(Function(L) (L.Saldo_Inicial <> 0 OrElse L.Entradas <> 0 OrElse L.Saidas <> 0) AndAlso
                              (Not Saldo_Menor_Que.HasValue OrElse L.Saldo_Final < Saldo_Menor_Que.Value))
        Return If(Ordem = Por_Codigo, Linhas.OrderBy(Function(L) L.Codigo), Linhas.OrderBy(Function(L) L.Produto)).ToList()
    End Function

    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Inicial.Value.Date > Data_Final.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
        If Trocar_Codigo AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Novo Código", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
    End Sub

    ''' <summary>Checks the choices and reads the products' third-party stock (Lista), away from the screen's thread.</summary>
    Public Function Pesquisar_Acompanhamento() As Task
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Terceiro = Chave_Filtro(Detalhe_Fornecedor), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date, Depois_Fim = Fim.AddDays(1)
        Dim Tipo = Tipo_Relatorio, Ordem_Lista = Ordem, Limite = If(Saldo_Menor, CType(Valor_Estoque, Decimal?), Nothing)
        Dim Numero = If(Trocar_Codigo AndAlso Codigo_Troca IsNot Nothing, Codigo_Troca.Numero, 0)
        Dim Tipos = If(Tipo = Tipo_Relatorio_Acompanhamento_Estoque.De_Terceiros, Entram_Nosso_Poder.Concat(Saem_Nosso_Poder), Entram_Terceiros.Concat(Saem_Terceiros)).
            Select(Function(C) C.Split("|"c)(1)).Distinct().ToList()
        Return Task.Run(
            Sub()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Lidos = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                 Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                 Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                                 Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                                 Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                                 Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso Not M.Apagado AndAlso
                                       M.Ordem_Filial = Filial AndAlso M.Data < Depois_Fim AndAlso Tipos.Contains(O.Tipo) AndAlso
                                       (Terceiro = 0 OrElse M.Ordem_Cli_For = Terceiro) AndAlso (Produto = 0 OrElse P.Ordem = Produto) AndAlso
                                       (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso
                                       (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso
                                       (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                       (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                                 Select P.Ordem, P.Codigo, P.Nome, P.Cod_Fornec1, P.Cod_Fornec2, P.Cod_Fornec3, P.Cod_Fornec4, P.Cod_Fornec5, P.Cod_Fornec6,
                                        M.Data, M.Entrada_Saida, Tipo_Da_Operacao = O.Tipo, I.Quantidade).ToList()
                    Lista = Acompanhamento(Lidos.Where(Function(L) L.Data.HasValue).Select(
                        Function(L) (L.Ordem, Classe_Pedido_Fornecedor_Relatorio.Codigo_Impresso(L.Codigo, {L.Cod_Fornec1, L.Cod_Fornec2, L.Cod_Fornec3, L.Cod_Fornec4, L.Cod_Fornec5, L.Cod_Fornec6}, Numero),
                                     L.Nome, L.Data.Value, L.Entrada_Saida, L.Tipo_Da_Operacao, L.Quantidade)), Tipo, Inicio, Fim, Limite, Ordem_Lista)
                End Using
            End Sub)
    End Function

    ''' <summary>Prints the products read with their balance before the period, what went in and came out, and the final balance.</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Acompanhamento de Estoque de Terceiros")
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Saldo_Inicial", "Saldo Inicial", "N3", True).
            Coluna("Entradas", "Entradas", "N3", True).Coluna("Saidas", "Saídas", "N3", True).Coluna("Saldo_Final", "Saldo Final", "N3", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Cabecalho.Add(New Campo_Relatorio("Estoque") With {.Text = Ex_Enumeradores.Ler_Nome(Tipo_Relatorio)})
        Modelo.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Cliente/Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        If Saldo_Menor Then Modelo.Filtro("Saldo menor que", Valor_Estoque, "N3")
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
