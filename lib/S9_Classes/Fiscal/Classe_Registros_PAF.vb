Imports System.Collections.ObjectModel
Imports System.Text
Imports JaltaRio_Funcoes.Extensoes_String
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The PAF-ECF registers file (UC_Fiscal_Registros_PAF): the products of a partial stock are chosen in Detalhe_Produto
''' and added once each. Gerar_Arquivo writes the file of the published layout (Ato COTEPE/ICMS 09/13), one register a
''' line of fixed-width fields (numbers right-aligned and zero-filled, texts left-aligned and space-filled): U1 the
''' branch, A2 the period's sales by day, kind of document and means of payment, P2 and E2 the products and their stock
''' (all active ones for the total stock), E3 the printer (Impressora; none chosen: this computer's) and the moment of the
''' stock by its clock. The file's signature line (EAD) needs the software house's own key and is not written. Mensagem
''' reports its progress.
''' </summary>
Public Class Classe_Registros_PAF

    Public Event Mensagem(Texto As String)

    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Produtos As New ObservableCollection(Of Prod_Serv)

    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    ''' <summary>Only the products listed (Produtos), or all active ones (Estoque_Total).</summary>
    Public Property Estoque_Parcial As Boolean
    Public Property Estoque_Total As Boolean
        Get
            Return Not Estoque_Parcial
        End Get
        Set(value As Boolean)
            Estoque_Parcial = Not value
        End Set
    End Property
    ''' <summary>The file to write.</summary>
    Public Property Arquivo As String = ""
    ''' <summary>The printer of the branch chosen (Nothing: this computer's).</summary>
    Public Property Impressora As Parametros_Fiscal

    Private _Impressoras As List(Of Parametros_Fiscal)
    ''' <summary>The fiscal printers of the current branch.</summary>
    Public ReadOnly Property Impressoras As List(Of Parametros_Fiscal)
        Get
            If _Impressoras Is Nothing Then
                Dim Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Impressoras = Contexto.Set(Of Parametros_Fiscal)().AsNoTracking().Where(Function(P) P.Ordem_Filial = Filial AndAlso Not P.Somente_Cadastro).ToList()
                End Using
            End If
            Return _Impressoras
        End Get
    End Property

    ''' <summary>Adds the product chosen; False when none is chosen or it is already in the list.</summary>
    Public Function Adicionar_Produto() As Boolean
        Dim Produto = Detalhe_Produto.Linha_Detalhe
        If Produto Is Nothing OrElse Produtos.Any(Function(P) P.Ordem = Produto.Ordem) Then Return False
        Produtos.Add(Produto)
        Return True
    End Function

    Public Sub Remover_Produto(Produto As Prod_Serv)
        Produtos.Remove(Produto)
    End Sub

    ''' <summary>A number of Tamanho digits, right-aligned and zero-filled.</summary>
    Private Shared Function Numero(Valor As String, Tamanho As Integer) As String
        Return Somente_Numeros(Valor).PadLeft(Tamanho, "0"c)
    End Function

    ''' <summary>A value of Tamanho digits with Casas of them decimals, no point.</summary>
    Private Shared Function Valor(Quantia As Decimal, Tamanho As Integer, Casas As Integer) As String
        Return Numero((Math.Abs(Quantia) * CDec(10 ^ Casas)).ToString("0"), Tamanho)
    End Function

    ''' <summary>A text of Tamanho characters, left-aligned and space-filled.</summary>
    Private Shared Function Texto(Valor As String, Tamanho As Integer) As String
        Return Left(If(Valor, ""), Tamanho).PadRight(Tamanho)
    End Function

    ''' <summary>
    ''' Checks the period, the file and the products of a partial stock, and writes the file: the dates are required, the
    ''' final not before the initial (Campo_Obrigatorio_Branco / Campo_Incorreto).
    ''' </summary>
    Public Sub Gerar_Arquivo()
        Classe_Fiscal_LMF.Validar_Intervalo(True, Data_Inicial, Data_Final, 0, 0)
        If String.IsNullOrWhiteSpace(Arquivo) Then Throw New Campo_Obrigatorio_Branco("Arquivo", "Informe o arquivo a gerar.")
        If Estoque_Parcial AndAlso Produtos.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Produtos", "Adicione os produtos do estoque parcial.")
        Dim Filial = CType(Ambiente.Filial_Atual.Instancia, Filiais)
        Dim CNPJ = Numero(Filial.CNPJ, 14)
        Dim Linhas As New List(Of String)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            RaiseEvent Mensagem("Lendo a filial...")
            Dim IM = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) C.Ordem = Filial.Ordem_Cli_For).Select(Function(C) C.Inscricao_Municipal).FirstOrDefault()
            Linhas.Add("U1" & CNPJ & Texto(Somente_Numeros(Filial.IE), 14) & Texto(Somente_Numeros(IM), 14) & Texto(Filial.Razao_Social, 50))

            RaiseEvent Mensagem("Lendo as vendas do período...")
            Dim Recebimentos = Classe_Vendas_Tipo_Recebimento_Relatorio.Recebimentos_Vendas(Contexto, Filial.Ordem, 0, Data_Inicial.Value, Data_Final.Value)
            Dim Ordens = Recebimentos.Select(Function(R) R.Ordem).ToList(), Movimentos = Recebimentos.Select(Function(R) R.Ordem_Movimento).ToList()
            Dim Contas = Classe_Vendas_Tipo_Recebimento_Relatorio.Contas_Recebimentos(Contexto, Ordens)
            ' The kind of document of each sale: 1 a fiscal coupon (model 2D), 3 a note (other models), 2 none (a non-fiscal voucher).
            Dim Modelos = Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking().Where(Function(D) Movimentos.Contains(D.Ordem_Movimento)).ToList()
            Dim Tipo_Documento = Function(Ordem As Integer) If(Modelos.Where(Function(D) D.Ordem_Movimento = Ordem).Select(Function(D) If(D.Modelo = "2D", "1", "3")).FirstOrDefault(), "2")
            For Each Dia In Recebimentos.GroupBy(Function(R) New With {Key .Data = R.Data.Value.Date, Key .Tipo = Tipo_Documento(R.Ordem_Movimento)}).OrderBy(Function(D) D.Key.Data).ThenBy(Function(D) D.Key.Tipo)
                For Each Forma In Classe_Vendas_Tipo_Recebimento_Relatorio.Totalizar(Dia, Contas.Where(Function(C) Dia.Any(Function(R) R.Ordem = C.Ordem_Formas_Recebimento_Pagamento_Origem)))
                    Linhas.Add("A2" & Dia.Key.Data.ToString("yyyyMMdd") & Texto(Forma.Tipo, 25) & Dia.Key.Tipo & Valor(Forma.Valor, 12, 2))
                Next
            Next

            RaiseEvent Mensagem("Lendo os produtos...")
            Dim Lista = If(Estoque_Parcial, Produtos.ToList(), Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Not P.Inativo).OrderBy(Function(P) P.Codigo).ToList())
            Dim Unidades = Contexto.Set(Of Unidades_Venda)().AsNoTracking().ToDictionary(Function(U) U.Ordem, Function(U) U.Codigo)
            Dim Escolhidos = Lista.Select(Function(P) P.Ordem).ToList(), Classes = Lista.Select(Function(P) P.Ordem_Classe_Imposto_Saida).ToList()
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) Escolhidos.Contains(P.Ordem_Prod_Serv)).OrderBy(Function(P) P.Ordem_Tabela_Preco).ToList()
            ' The printer's tax situation and rate of the product's exit tax class in the branch's state.
            Dim Impostos = Contexto.Set(Of View_Classe_Imposto_Operacao)().AsNoTracking().Where(Function(O) Classes.Contains(O.Ordem_Classe_Imposto)).
                OrderBy(Function(O) O.Codigo_Operacao).ToList().Where(Function(O) Classe_Classe_Imposto_Operacao.Lista_Estados(O.Estados).Contains(If(Filial.UF, "").ToUpperInvariant())).ToList()
            Dim Estoques As New List(Of String)
            For Each Produto In Lista
                Dim Servico = Produto.Tipo = "V"
                Dim Imposto = Impostos.FirstOrDefault(Function(O) O.Ordem_Classe_Imposto = Produto.Ordem_Classe_Imposto_Saida)
                Dim Preco = Precos.FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Produto.Ordem)
                Dim Produto_Linha = CNPJ & Texto(Produto.Codigo, 14) & Texto(Produto.Nome, 50) & Texto(If(Unidades.ContainsKey(Produto.Ordem_Unidade_Venda), Unidades(Produto.Ordem_Unidade_Venda), ""), 6)
                ' IAT A: the printer rounds; IPPT P: a finished product (SPED item kind 04), T: a third party's.
                Linhas.Add("P2" & Produto_Linha & "A" & If(Produto.Tipo_Item = "04", "P", "T") &
                           Texto(If(Imposto Is Nothing, "", If(Servico, Imposto.Imp_Fiscal_Tipo_Servico, Imposto.Imp_Fiscal_Tipo_Produto)), 1) &
                           Valor(If(Imposto Is Nothing, 0D, If(Servico, Imposto.Imp_Fiscal_Percentual_Servico, Imposto.Imp_Fiscal_Percentual_Produto)), 4, 2) & Valor(If(Preco?.Preco, 0D), 12, 2))
                Dim Quantidade = Classe_ProdServ_Estoque.Saldo(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(), Produto.Ordem, Filial.Ordem)
                Estoques.Add("E2" & Produto_Linha & If(Quantidade < 0, "-", "+") & Valor(Quantidade, 9, 3))
            Next
            Linhas.AddRange(Estoques)

            RaiseEvent Mensagem("Lendo a impressora fiscal...")
            Dim ECF = If(Impressora, Contexto.Set(Of Parametros_Fiscal)().Find(Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal))
            Dim Momento = Impressora_Fiscal.Instancia.Data_Hora
            Linhas.Add("E3" & Texto(ECF.Numero_Serie, 20) & Texto(ECF.MF_Adicional, 1) & Texto("ECF-IF", 7) & Texto(ECF.Marca, 20) & Texto(ECF.Modelo, 20) &
                       Momento.ToString("yyyyMMdd") & Momento.ToString("HHmmss"))
        End Using
        RaiseEvent Mensagem("Gravando o arquivo...")
        IO.File.WriteAllLines(Arquivo, Linhas, Encoding.GetEncoding("ISO-8859-1"))
    End Sub

End Class
