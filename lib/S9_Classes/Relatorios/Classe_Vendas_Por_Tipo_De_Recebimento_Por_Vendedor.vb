Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales by form of receipt of each seller (a Corporate report, as its screen checks): what the sales of
''' the branch (required) received in the period, by the seller the sale names as first or second seller or as its
''' commissioned person (Vendas_De), of the one chosen or of all, summed by form of receipt as the sales by form of
''' receipt sum them (Classe_Vendas_Tipo_Recebimento_Relatorio.Totalizar); each form under its seller, or one line per
''' seller (Tipo_Layout).
''' </summary>
Public Class Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Date.Today, Date.Today)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Exit Sub
        Detalhe_Filial.Valor_Salvar = Filial.Ordem
        Detalhe_Filial.Valor_Chave = Filial.Codigo
        Detalhe_Filial.Valor_Detalhe = Filial.Nome
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor_1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor_2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Vendas_De As Vendedor_Relatorio_Comissoes
    Public Property Vendas_De As Vendedor_Relatorio_Comissoes
        Get
            Return _Vendas_De
        End Get
        Set(value As Vendedor_Relatorio_Comissoes)
            SetProperty(_Vendas_De, value)
        End Set
    End Property
    Public ReadOnly Property Lista_Vendas_De As New List(Of Enum_Combo) From {
        New Enum_Combo(Vendedor_Relatorio_Comissoes.Vendedor1, 0, "Vendedor 1", Nothing),
        New Enum_Combo(Vendedor_Relatorio_Comissoes.Vendedor2, 1, "Vendedor 2", Nothing),
        New Enum_Combo(Vendedor_Relatorio_Comissoes.Comissionado, 2, "Comissionado", Nothing)}

    Public Property Tipo_Layout As Layout_Tipo_Recebimento_Vendedor
    Public ReadOnly Property Lista_Layouts As Lista_Combo = Ex_Enumeradores.Listar(Of Layout_Tipo_Recebimento_Vendedor)(GetType(Layout_Tipo_Recebimento_Vendedor))

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Tipo_Recebimento_Vendedor)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>The detail of the seller of the kind read.</summary>
    Private ReadOnly Property Detalhe_Vendedor As Detalhes_Sub_Tabela
        Get
            Select Case Vendas_De
                Case Vendedor_Relatorio_Comissoes.Vendedor2 : Return Detalhe_Vendedor_2
                Case Vendedor_Relatorio_Comissoes.Comissionado : Return Detalhe_Comissionado
                Case Else : Return Detalhe_Vendedor_1
            End Select
        End Get
    End Property

    ''' <summary>The seller the kind names in a sale.</summary>
    Public Shared Function Vendedor_Da_Venda(Venda As Movimento, Vendas_De As Vendedor_Relatorio_Comissoes) As Integer
        Select Case Vendas_De
            Case Vendedor_Relatorio_Comissoes.Vendedor2 : Return Venda.Ordem_Vendedor2
            Case Vendedor_Relatorio_Comissoes.Comissionado : Return Venda.Ordem_Comissionado
            Case Else : Return Venda.Ordem_Vendedor1
        End Select
    End Function

    ''' <summary>
    ''' The forms of receipt of each seller's sales (the settlements of his sales and the accounts they made), sellers by
    ''' name; in the summary, one line per seller with all he received.
    ''' </summary>
    Public Shared Function Totalizar(Recebimentos As IEnumerable(Of Tuple(Of String, Financeiro_Formas_Recebimento_Pagamento_v2)), Contas As IEnumerable(Of Financeiro_Contas),
                                     Layout As Layout_Tipo_Recebimento_Vendedor) As List(Of Linha_Tipo_Recebimento_Vendedor)
        Dim Linhas As New List(Of Linha_Tipo_Recebimento_Vendedor)
        For Each Do_Vendedor In Recebimentos.GroupBy(Function(R) R.Item1).OrderBy(Function(G) G.Key)
            Dim Ordens = Do_Vendedor.Select(Function(R) R.Item2.Ordem).ToList()
            Dim Tipos = Classe_Vendas_Tipo_Recebimento_Relatorio.Totalizar(Do_Vendedor.Select(Function(R) R.Item2), Contas.Where(Function(C) Ordens.Contains(C.Ordem_Formas_Recebimento_Pagamento_Origem)))
            If Layout = Layout_Tipo_Recebimento_Vendedor.Resumido Then
                If Tipos.Count > 0 Then Linhas.Add(New Linha_Tipo_Recebimento_Vendedor With {.Vendedor = Do_Vendedor.Key, .Tipo = "Total", .Valor = Tipos.Sum(Function(T) T.Valor), .Percentual = 100D})
            Else
                Linhas.AddRange(Tipos.Select(Function(T) New Linha_Tipo_Recebimento_Vendedor With {.Vendedor = Do_Vendedor.Key, .Tipo = T.Tipo, .Valor = T.Valor, .Percentual = T.Percentual}))
            End If
        Next
        Return Linhas
    End Function

    ''' <summary>Validates the filters, reads what each seller's sales received and opens the report.</summary>
    Public Sub Pesquisar()
        If Ordem(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        Dim Filial = Ordem(Detalhe_Filial), Vendedor = Ordem(Detalhe_Vendedor), De = Vendas_De
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos_Banco = (From R In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsNoTracking()
                               Join M In Contexto.Set(Of Movimento)() On R.Ordem_Movimento Equals M.Ordem
                               Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                                     R.Pagar_Receber = Receber AndAlso M.Ordem_Filial = Filial AndAlso R.Data >= Inicio AndAlso R.Data < Fim
                               Select R, M).ToList()
            If De = Vendedor_Relatorio_Comissoes.Comissionado Then Classe_Comissoes_Por_Venda_Relatorio.Ler_Comissionados(Contexto, Lidos_Banco.Select(Function(L) L.M), Vendedor)
            Dim Lidos = Lidos_Banco.Select(Function(L) New With {L.R, .Vendedor = Vendedor_Da_Venda(L.M, De)}).
                Where(Function(L) L.Vendedor <> 0 AndAlso (Vendedor = 0 OrElse L.Vendedor = Vendedor)).ToList()
            Dim Ordens_Vendedores = Lidos.Select(Function(L) L.Vendedor).Distinct().ToList()
            Dim Nomes As Dictionary(Of Integer, String)
            If De = Vendedor_Relatorio_Comissoes.Comissionado Then
                Nomes = Contexto.Set(Of Cli_For)().Where(Function(C) Ordens_Vendedores.Contains(C.Ordem)).Select(Function(C) New With {C.Ordem, C.Nome}).ToList().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
            Else
                Nomes = Contexto.Set(Of Funcionarios)().Where(Function(F) Ordens_Vendedores.Contains(F.Ordem)).Select(Function(F) New With {F.Ordem, F.Nome}).ToList().ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
            End If
            Dim Ordens = Lidos.Select(Function(L) L.R.Ordem).ToList()
            Dim Contas = Classe_Vendas_Tipo_Recebimento_Relatorio.Contas_Recebimentos(Contexto, Ordens)
            Linhas = Totalizar(Lidos.Select(Function(L) Tuple.Create(If(Nomes.ContainsKey(L.Vendedor), Nomes(L.Vendedor), CStr(L.Vendedor)), L.R)), Contas, Tipo_Layout)
        End Using
        Abrir_Relatorio()
    End Sub

    ''' <summary>Prints the lines read, a group per seller unless summarised.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Vendas por Tipo de Recebimento por Vendedor")
        If Tipo_Layout = Layout_Tipo_Recebimento_Vendedor.Resumido Then
            Layout.Coluna("Vendedor", Lista_Vendas_De(Vendas_De).Nome).Coluna("Valor", "Valor", "N2", True)
        Else
            Layout.Campo_Grupo = "Vendedor"
            Layout.Titulo_Grupo = Lista_Vendas_De(Vendas_De).Nome & ": "
            Layout.Coluna("Tipo", "Tipo de Recebimento").Coluna("Valor", "Valor", "N2", True).Coluna("Percentual", "%", "N2")
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro(Lista_Vendas_De(Vendas_De).Nome, Detalhe_Vendedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
