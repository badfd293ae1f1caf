Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The complete selling-price calculation: Pesquisa_Produtos lists the active products of the filters (those of
''' the simplified calculation, and the products of the entry invoice chosen) with their costs and the price the rule
''' of each gives for the destination table; Ajustar_Precos writes the prices of the rows marked (and, when asked, the
''' new costs) and raises Ajustou_Custos with how many were adjusted or the error met.
''' The cost before is the supplier's list price less its discount in the product's cost assistant (the branch's cost
''' when there is none); the cost after is the invoice's unit value (without it, the same). The calculated costs add the
''' purchase taxes of the assistant. The integral price is the assistant's sale price over the calculated cost (without
''' an assistant: the calculated cost plus the product's markup, Perc_Lucro); it is partial (the average of the table's
''' price and the integral one weighted by the stock before the invoice and the quantity it brought) when the invoice
''' brings a product still in stock with a price; then rounded as chosen.
''' </summary>
Public Class Classe_Calculo_Preco_Venda_Completo
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Nome_Seguranca As String = "Calcula_Preco_Venda_Completo"

    Public Event Ajustou_Custos(Qtde As Long, Erro As Exception)

    Private Shared ReadOnly Property Conexao_Principal As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtro As New Classe_Calculo_Preco_Venda_Completo_Filtro

    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao_Principal, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao_Principal, "Codigo", "Nome", "Ordem")

    Private _Lista_Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables the destination is chosen from.</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Lista_Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Lista_Tabelas_Preco
        End Get
    End Property

    ''' <summary>The name of the destination table chosen.</summary>
    Public ReadOnly Property Nome_Tabela As String
        Get
            Dim Ordem = Controlador_Filtro.Ordem_Tabela_Preco_Original
            Dim Tabela = Lista_Tabelas_Preco.Find(Function(T) T.Ordem = Ordem)
            Return If(Tabela Is Nothing, "", Tabela.Nome)
        End Get
    End Property

    Public ReadOnly Property Valores_Arredondar_Tabela_Preco As New List(Of Decimal) From {0.01D, 0.05D, 0.1D, 0.5D, 1D}

    Private _Lista_Produtos As New List(Of Linha_Calculo_Preco_Venda_Completo)
    Public Property Lista_Produtos_Calculo_Preco_Venda_Completo As List(Of Linha_Calculo_Preco_Venda_Completo)
        Get
            Return _Lista_Produtos
        End Get
        Set(value As List(Of Linha_Calculo_Preco_Venda_Completo))
            SetProperty(_Lista_Produtos, value)
        End Set
    End Property

    Private Function Filtros() As Filtro_Produtos_Preco
        Return New Filtro_Produtos_Preco With {
            .Ordem_Prod_Serv = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Produto), .Ordem_Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe), .Ordem_Subclasse = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_SubClasse),
            .Ordem_Grupo = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Grupo), .Ordem_Familia = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Familia), .Ordem_Pesquisa1 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa1),
            .Ordem_Pesquisa2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa2), .Ordem_Pesquisa3 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Pesquisa3), .Ordem_Fornecedor = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fornecedor),
            .Ordem_Fabricante = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Fabricante)}
    End Function

    ''' <summary>Lists the products of the filters with their costs and the prices calculated for the destination table.</summary>
    Public Sub Pesquisa_Produtos()
        Dim Destino = Controlador_Filtro.Ordem_Tabela_Preco_Original
        If Destino = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Destino", "Escolha a tabela de destino para os preços.")
        Dim Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Dim Nota = Controlador_Filtro.Nota_Fiscal.Trim()
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Lista As New List(Of Linha_Calculo_Preco_Venda_Completo)
        Using Contexto = S9DbContext.Conectar(Conexao_Principal, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Filtros().Aplicar(Contexto)
            Dim Itens_Nota As New List(Of View_Movimento_Prod_Serv)
            Dim Ordens_Nota As New List(Of Integer)
            If Nota <> "" Then
                Ordens_Nota = Contexto.Set(Of Movimento)().Where(Function(M) M.Entrada_Saida = Entrada AndAlso M.Documento = Nota AndAlso M.Ordem_Filial = Ordem_Filial AndAlso
                                                                     Not M.Apagado).Select(Function(M) M.Ordem).ToList()
                Itens_Nota = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) Ordens_Nota.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida).ToList()
                Dim Da_Nota = Itens_Nota.Where(Function(I) I.Ordem_Prod_Serv.HasValue).Select(Function(I) I.Ordem_Prod_Serv.Value).Distinct().ToList()
                Consulta = Consulta.Where(Function(P) Da_Nota.Contains(P.Ordem))
            End If
            Dim Produtos = Consulta.ToList()
            Dim Ordens = Produtos.Select(Function(P) P.Ordem).ToList()
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Tabela_Preco = Destino AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
            Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking().Where(Function(F) F.Ordem_Filial = Ordem_Filial AndAlso Ordens.Contains(F.Ordem_Prod_Serv)).ToList()
            Dim Assistentes = Contexto.Set(Of Prod_Serv_Assis_Custo)().AsNoTracking().Where(Function(A) Ordens.Contains(A.Ordem_Prod_Serv)).ToList()
            Dim Fornecedores = (From S In Contexto.Set(Of Prod_Serv_Fornecedores)() Join C In Contexto.Set(Of Cli_For)() On S.Ordem_Cli_For Equals C.Ordem
                                Where Ordens.Contains(S.Ordem_Prod_Serv) Order By S.Ordem Select S.Ordem_Prod_Serv, C.Nome).ToList()
            Dim Ultimas_Entradas = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)() Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                    Where M.Entrada_Saida = Entrada AndAlso M.Ordem_Filial = Ordem_Filial AndAlso Not I.Linha_Excluida AndAlso
                                          Ordens.Contains(I.Ordem_Prod_Serv.Value) AndAlso Not Ordens_Nota.Contains(M.Ordem)
                                    Group By Ordem = I.Ordem_Prod_Serv.Value Into Ultima = Max(M.Data)).ToList()
            Dim Fabricantes = Contexto.Set(Of Fabricantes)().AsNoTracking().ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
            Dim Nomes_Grupos = Contexto.Set(Of Grupos)().AsNoTracking().ToDictionary(Function(G) G.Ordem, Function(G) G.Nome)
            Dim Nomes_Familias = Contexto.Set(Of Familias)().AsNoTracking().ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
            Dim Impostos = Contexto.Set(Of Classe_Imposto)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)

            For Each P In Produtos
                Dim Ordem = P.Ordem
                Dim Custo = Custos.FirstOrDefault(Function(F) F.Ordem_Prod_Serv = Ordem)
                Dim Assistente = Assistentes.FirstOrDefault(Function(A) A.Ordem_Prod_Serv = Ordem)
                Dim Preco = Precos.FirstOrDefault(Function(T) T.Ordem_Prod_Serv = Ordem)
                Dim Fornecedor = Fornecedores.FirstOrDefault(Function(F) F.Ordem_Prod_Serv = Ordem)
                Dim Ultima = Ultimas_Entradas.FirstOrDefault(Function(U) U.Ordem = Ordem)
                Dim Linha As New Linha_Calculo_Preco_Venda_Completo With {
                    .Ordem_Prod_Serv = Ordem, .Codigo = P.Codigo, .Nome_Modelo = P.Nome,
                    .Fornecedor_Principal = If(Fornecedor Is Nothing, "", Fornecedor.Nome),
                    .Marca = Nome_Em(Fabricantes, P.Ordem_Fabricante), .Grupo = Nome_Em(Nomes_Grupos, P.Ordem_Grupo),
                    .Subgrupo = Nome_Em(Nomes_Familias, P.Ordem_Familia), .Nome_Tabela_Impostos_Calculo = Nome_Em(Impostos, P.Ordem_Classe_Imposto_Entrada),
                    .Data_Preco_Custo_Anterior = If(Ultima Is Nothing, Nothing, Ultima.Ultima),
                    .Preco_Custo_Avulso_Anterior = If(Custo Is Nothing, 0D, Custo.Preco_Custo),
                    .Preco_Custo_Lista_Anterior = If(Assistente Is Nothing, 0D, Assistente.Compra_Preco_Lista),
                    .Preco_Venda_Anterior = If(Preco Is Nothing, 0D, Preco.Preco)}
                Dim Da_Nota = Itens_Nota.Where(Function(I) I.Ordem_Prod_Serv.GetValueOrDefault() = Ordem).ToList()
                Linha.Quantidade_Nota = Da_Nota.Sum(Function(I) I.Quantidade)
                If Linha.Quantidade_Nota > 0 Then
                    Linha.Preco_Custo_Lista_Atual = Math.Round(Da_Nota.Sum(Function(I) I.Preco_Total) / Linha.Quantidade_Nota, 4)
                    Linha.Preco_Custo_Avulso_Atual = Math.Round(Da_Nota.Sum(Function(I) I.Preco_Total_Com_Desconto) / Linha.Quantidade_Nota, 4)
                    Dim Efetivada = Da_Nota.Where(Function(I) I.Estoque_Efetivado <> 0).Sum(Function(I) I.Quantidade)
                    Linha.Estoque_Anterior = Math.Max(0D, Classe_ProdServ_Estoque.Saldo(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(),
                                                                                      Contexto.Set(Of Movimento)().AsNoTracking(), Ordem, Ordem_Filial) - Efetivada)
                End If
                Calcular_Linha(Linha, Assistente, P.Perc_Lucro, Controlador_Filtro)
                Lista.Add(Linha)
            Next
        End Using
        Controlador_Filtro.Manipulacao_Pode_Alterar_Preco_Tabela = S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(
            CInt(Ambiente.Usuario_Atual.Instancia.Ordem), Nome_Seguranca, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, Nothing, "", False)
        Lista_Produtos_Calculo_Preco_Venda_Completo = Lista
    End Sub

    Private Shared Function Nome_Em(Nomes As Dictionary(Of Integer, String), Ordem As Integer) As String
        Dim Nome As String = Nothing
        Return If(Nomes.TryGetValue(Ordem, Nome), Nome, "")
    End Function

    ''' <summary>
    ''' Works out a row: the costs before (the list price less the assistant's discount, else the branch's cost) and after
    ''' (the invoice's unit value when the invoice brought the product, else the same), the calculated costs, the profit of
    ''' the table's price and the new price (integral or partial, rounded as Filtro says).
    ''' </summary>
    Public Shared Sub Calcular_Linha(Linha As Linha_Calculo_Preco_Venda_Completo, Assistente As Prod_Serv_Assis_Custo, Perc_Lucro As Decimal,
                                     Filtro As Classe_Calculo_Preco_Venda_Filtro)
        Dim Com_Lista = Assistente IsNot Nothing AndAlso Linha.Preco_Custo_Lista_Anterior > 0D
        Linha.Preco_Custo_Anterior = If(Com_Lista, Math.Round(Linha.Preco_Custo_Lista_Anterior * (1D - Assistente.Compra_Desconto_Percentual / 100D), 4),
                                        Linha.Preco_Custo_Avulso_Anterior)
        If Linha.Quantidade_Nota > 0D Then
            Linha.Preco_Custo_Atual = Linha.Preco_Custo_Avulso_Atual
        Else
            Linha.Preco_Custo_Lista_Atual = Linha.Preco_Custo_Lista_Anterior
            Linha.Preco_Custo_Avulso_Atual = Linha.Preco_Custo_Avulso_Anterior
            Linha.Preco_Custo_Atual = Linha.Preco_Custo_Anterior
        End If
        Dim Anterior = Calculo_Assistente(Assistente, Linha.Preco_Custo_Anterior)
        Dim Atual = Calculo_Assistente(Assistente, Linha.Preco_Custo_Atual)
        Linha.Preco_Custo_Anterior_Calculado = If(Anterior Is Nothing, Linha.Preco_Custo_Anterior, Anterior.Compra_Preco_Total)
        Linha.Preco_Custo_Atual_Calculado = If(Atual Is Nothing, Linha.Preco_Custo_Atual, Atual.Compra_Preco_Total)
        Linha.Calcular_Lucro_Anterior()

        Dim Integral = If(Atual Is Nothing, Linha.Preco_Custo_Atual_Calculado * (1D + Perc_Lucro / 100D), Atual.Venda_Preco_Calculado)
        Dim Novo = Integral
        Linha.Tipo_Ajuste = Linha_Calculo_Preco_Venda_Completo.Ajuste_Integral
        If Linha.Quantidade_Nota > 0D AndAlso Linha.Estoque_Anterior > 0D AndAlso Linha.Preco_Venda_Anterior > 0D Then
            Linha.Tipo_Ajuste = Linha_Calculo_Preco_Venda_Completo.Ajuste_Parcial
            Novo = (Linha.Preco_Venda_Anterior * Linha.Estoque_Anterior + Integral * Linha.Quantidade_Nota) / (Linha.Estoque_Anterior + Linha.Quantidade_Nota)
        End If
        ' A product with no cost has no new price to work out: it keeps the table's (and is not marked).
        Linha.Preco_Venda_Atual = If(Linha.Preco_Custo_Atual = 0D, Linha.Preco_Venda_Anterior, Math.Max(0D, Filtro.Arredondar(Novo)))
    End Sub

    ''' <summary>The product's cost assistant worked out over the cost given as its purchase price (Nothing when it has none).</summary>
    Private Shared Function Calculo_Assistente(Assistente As Prod_Serv_Assis_Custo, Custo As Decimal) As Prod_Serv_Assis_Custo
        If Assistente Is Nothing Then Return Nothing
        Dim Copia As New Prod_Serv_Assis_Custo
        Classe_Prod_Serv_Assistente_Custo.Copiar_Valores(Assistente, Copia)
        Copia.Compra_Preco_Lista = Custo
        Copia.Compra_Desconto_Percentual = 0D
        Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Copia)
        Return Copia
    End Function

    ''' <summary>
    ''' Writes the new price of each row marked into the destination table and, with Atualiza_Custos, its cost after into
    ''' the branch's cost and the list price after into its cost assistant; raises Ajustou_Custos with how many rows were
    ''' written, or with the error that stopped it.
    ''' </summary>
    Public Sub Ajustar_Precos(Optional Atualiza_Custos As Boolean = False)
        Dim Qtde As Long = 0
        Dim Erro As Exception = Nothing
        Try
            Dim Destino = Controlador_Filtro.Ordem_Tabela_Preco_Original
            If Destino = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Destino", "Escolha a tabela de destino para os preços.")
            Dim Marcadas = Lista_Produtos_Calculo_Preco_Venda_Completo.Where(Function(L) L.Alterar).ToList()
            If Marcadas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Alterar", "Não há produtos marcados para ajustar.")
            Dim Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
            Dim Ordens = Marcadas.Select(Function(L) L.Ordem_Prod_Serv).ToList()
            Using Contexto = S9DbContext.Conectar(Conexao_Principal, Ambiente.Banco_Dados.Caminho_ArqID, False)
                Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Destino AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
                Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Ordem_Filial AndAlso Ordens.Contains(F.Ordem_Prod_Serv)).ToList()
                Dim Assistentes = Contexto.Set(Of Prod_Serv_Assis_Custo)().Where(Function(A) Ordens.Contains(A.Ordem_Prod_Serv)).ToList()
                For Each L In Marcadas
                    Dim Ordem = L.Ordem_Prod_Serv
                    Dim Preco = Precos.FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Ordem)
                    If Preco Is Nothing Then
                        Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = Ordem, .Ordem_Tabela_Preco = Destino}
                        Contexto.Set(Of Prod_Serv_Precos)().Add(Preco)
                    End If
                    Preco.Preco = L.Preco_Venda_Atual
                    If Atualiza_Custos Then
                        Dim Custo = Custos.FirstOrDefault(Function(F) F.Ordem_Prod_Serv = Ordem)
                        If Custo Is Nothing Then
                            Custo = New Prod_Serv_Filial With {.Ordem_Prod_Serv = Ordem, .Ordem_Filial = Ordem_Filial}
                            Contexto.Set(Of Prod_Serv_Filial)().Add(Custo)
                        End If
                        Custo.Preco_Custo = L.Preco_Custo_Atual
                        Dim Assistente = Assistentes.FirstOrDefault(Function(A) A.Ordem_Prod_Serv = Ordem)
                        If Assistente IsNot Nothing AndAlso Assistente.Compra_Preco_Lista > 0D Then
                            Assistente.Compra_Preco_Lista = L.Preco_Custo_Lista_Atual
                            Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Assistente)
                        End If
                    End If
                    Qtde += 1
                Next
                Contexto.SaveChanges()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Ajustou_Custos(Qtde, Erro)
    End Sub

    ''' <summary>Empties the list and the choices.</summary>
    Public Sub Limpar_Campos()
        Lista_Produtos_Calculo_Preco_Venda_Completo = New List(Of Linha_Calculo_Preco_Venda_Completo)
        Controlador_Filtro.Limpar_Propriedades()
        Controlador_Filtro.Nota_Fiscal = ""
        Controlador_Filtro.Lista_Selecao = Nothing
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Produto, Detalhe_Classe, Detalhe_SubClasse, Detalhe_Grupo, Detalhe_Familia, Detalhe_Pesquisa1,
                                                    Detalhe_Pesquisa2, Detalhe_Pesquisa3, Detalhe_Fornecedor, Detalhe_Fabricante}
            Detalhe.Inicializar()
        Next
        Envia_Propriedade_Alterada("Nome_Tabela")
    End Sub

End Class
