Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados

''' <summary>
''' The general report: for the kind chosen (Enumerador.Relatorios.Tipo_Relatorios) the consignments and the pre-sales
''' not cancelled (exits of an operation of that kind; the pre-sales not yet sold), the sales with an observation, the
''' fiscal documents issued and not cancelled, the accounts to receive still open (all, or only those overdue) or the
''' values of one of the three product searches, in the order of their names, ascending or descending.
''' </summary>
Public Class Classe_Cadastros_Geral_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The orders to choose from (the screen's order box).</summary>
    Public ReadOnly Property Lista_Ordenacao As Lista_Combo = Ex_Enumeradores.Listar(Of Tipo_Ordenacao)(GetType(Tipo_Ordenacao))

    ''' <summary>The lines read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Cadastro_Geral)

    ''' <summary>The lines in the order of their names (then codes), descending when Direcao is "DESC".</summary>
    Public Shared Function Ordenar(Linhas As IEnumerable(Of Linha_Cadastro_Geral), Direcao As String) As List(Of Linha_Cadastro_Geral)
        If String.Equals(Direcao, CStr(Ex_Enumeradores.Ler_Adicional(Tipo_Ordenacao.Decrescente)), StringComparison.OrdinalIgnoreCase) Then
            Return Linhas.OrderByDescending(Function(L) L.Nome).ThenByDescending(Function(L) L.Codigo).ToList()
        End If
        Return Linhas.OrderBy(Function(L) L.Nome).ThenBy(Function(L) L.Codigo).ToList()
    End Function

    ''' <summary>The accounts to receive still open among those given; Vencidas: only those due before Hoje.</summary>
    Public Shared Function Parcelas_Abertas(Contas As IEnumerable(Of Financeiro_Contas), Vencidas As Boolean, Hoje As Date) As List(Of Financeiro_Contas)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Situacao_Conta.Em_Aberto)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Pagar_Receber.Receber)
        Return Contas.Where(Function(C) C.Situacao = Aberto AndAlso C.Pagar_Receber = Receber AndAlso
                                        (Not Vencidas OrElse (C.Data_Vencimento.HasValue AndAlso C.Data_Vencimento.Value.Date < Hoje.Date))).ToList()
    End Function

    ''' <summary>Reads the lines of the kind whose code is Seleciona in the order Itens ("ASC"/"DESC") into Lista; Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar(Seleciona As String, Itens As String)
        Dim Tipo = Ex_Enumeradores.Ler_Item(Of Tipo_Relatorios, String)(Seleciona)
        Dim Linhas As List(Of Linha_Cadastro_Geral)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Select Case Tipo
                Case Tipo_Relatorios.Parcelas, Tipo_Relatorios.Parcelas_Vencidas
                    Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Pagar_Receber.Receber)
                    Dim Contas = Parcelas_Abertas(Contas_Receber(Contexto, Receber), Tipo = Tipo_Relatorios.Parcelas_Vencidas, Date.Today)
                    Dim Clientes = Nomes(Contexto, Contas.Select(Function(C) C.Ordem_Cli_For))
                    Linhas = Contas.Select(Function(C) New Linha_Cadastro_Geral With {.Codigo = C.Ordem.ToString(), .Nome = Nome_Cliente(Clientes, C.Ordem_Cli_For),
                                                                                     .Descricao = C.Descricao, .Data = C.Data_Vencimento, .Valor = C.Valor_Total}).ToList()
                Case Tipo_Relatorios.Nota_Fiscal
                    Linhas = (From D In Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking()
                              Join M In Contexto.Set(Of Movimento)() On D.Ordem_Movimento Equals M.Ordem
                              Group Join F In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals F.Ordem Into Clientes = Group
                              From F In Clientes.DefaultIfEmpty()
                              Where Not D.Documento_Cancelado AndAlso Not M.Apagado
                              Select New Linha_Cadastro_Geral With {.Codigo = D.Numero, .Nome = F.Nome, .Descricao = D.Descricao_Modelo_Fiscal,
                                                                   .Data = D.Data_Emissao, .Valor = M.Preco_Final_Somado}).ToList()
                Case Tipo_Relatorios.Pesquisa1
                    Linhas = Contexto.Set(Of Pesquisa1)().AsNoTracking().Where(Function(P) Not P.Inativo).
                        Select(Function(P) New Linha_Cadastro_Geral With {.Codigo = P.Codigo, .Nome = P.Nome}).ToList()
                Case Tipo_Relatorios.Pesquisa2
                    Linhas = Contexto.Set(Of Pesquisa2)().AsNoTracking().Where(Function(P) Not P.Inativo).
                        Select(Function(P) New Linha_Cadastro_Geral With {.Codigo = P.Codigo, .Nome = P.Nome}).ToList()
                Case Tipo_Relatorios.Pesquisa3
                    Linhas = Contexto.Set(Of Pesquisa3)().AsNoTracking().Where(Function(P) Not P.Inativo).
                        Select(Function(P) New Linha_Cadastro_Geral With {.Codigo = P.Codigo, .Nome = P.Nome}).ToList()
                Case Else
                    Linhas = Saidas(Contexto, Tipo)
            End Select
        End Using
        Lista = Ordenar(Linhas, Itens)
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Nothing))
    End Sub

    Private Shared Function Contas_Receber(Contexto As S9DbContext, Receber As String) As List(Of Financeiro_Contas)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Situacao_Conta.Em_Aberto)
        Return Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) C.Situacao = Aberto AndAlso C.Pagar_Receber = Receber).ToList()
    End Function

    Private Shared Function Nomes(Contexto As S9DbContext, Ordens As IEnumerable(Of Integer)) As Dictionary(Of Integer, String)
        Dim Lista = Ordens.Distinct().ToList()
        Return Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(F) Lista.Contains(F.Ordem)).ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
    End Function

    Private Shared Function Nome_Cliente(Clientes As Dictionary(Of Integer, String), Ordem As Integer) As String
        Return If(Clientes.ContainsKey(Ordem), Clientes(Ordem), "")
    End Function

    ''' <summary>
    ''' The exits of the kind: consignments and pre-sales not cancelled (the pre-sales not yet sold), sales with an
    ''' observation (the observation as description).
    ''' </summary>
    Private Shared Function Saidas(Contexto As S9DbContext, Tipo As Tipo_Relatorios) As List(Of Linha_Cadastro_Geral)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Tipos_Operacao As Enumerador.Operacao_Saida()
        Select Case Tipo
            Case Tipo_Relatorios.Consignado : Tipos_Operacao = {Enumerador.Operacao_Saida.Consignado, Enumerador.Operacao_Saida.Consignado_Aberto, Enumerador.Operacao_Saida.Saida_Consignacao}
            Case Tipo_Relatorios.Pre_Vendas : Tipos_Operacao = {Enumerador.Operacao_Saida.Pre_Venda}
            Case Else : Tipos_Operacao = {Enumerador.Operacao_Saida.Venda}
        End Select
        Dim Codigos = Tipos_Operacao.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
        Dim Com_Observacao = Tipo = Tipo_Relatorios.Vendas_em_Observacoes
        Dim Nao_Vendidas = Tipo = Tipo_Relatorios.Pre_Vendas
        Return (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                Group Join F In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals F.Ordem Into Clientes = Group
                From F In Clientes.DefaultIfEmpty()
                Where M.Entrada_Saida = Saida AndAlso Codigos.Contains(O.Tipo) AndAlso Not M.Apagado AndAlso Not V.Desefetivado AndAlso
                      (Not Com_Observacao OrElse (M.Observacao IsNot Nothing AndAlso M.Observacao <> "")) AndAlso (Not Nao_Vendidas OrElse Not V.Estoque_Efetivado)
                Select New Linha_Cadastro_Geral With {.Codigo = M.Sequencia.ToString(), .Nome = F.Nome, .Descricao = If(Com_Observacao, M.Observacao, O.Nome),
                                                     .Data = M.Data, .Valor = M.Preco_Final_Somado}).ToList()
    End Function

    ''' <summary>
    ''' Prints the lines given under Titulo, headed by the company's name, with the logo given; the columns a kind does not
    ''' fill are left out. Visualizar: shown in the preview, else sent straight to the printer.
    ''' </summary>
    Public Sub Abrir_Relatorio(Titulo As String, Linhas As List(Of Linha_Cadastro_Geral), Empresa As String, Logotipo As String, Visualizar As Boolean)
        Dim Layout As New Modelo_Relatorio(Titulo)
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome")
        If Linhas.Any(Function(L) Not String.IsNullOrEmpty(L.Descricao)) Then Layout.Coluna("Descricao", "Descrição")
        If Linhas.Any(Function(L) L.Data.HasValue) Then Layout.Coluna("Data", "Data", "dd/MM/yyyy")
        If Linhas.Any(Function(L) L.Valor.HasValue) Then Layout.Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        If Not String.IsNullOrEmpty(Logotipo) Then Layout.Imagem.Caminho = Logotipo
        Relatorio.Abrir(Linhas, Layout, Imprimir_Direto:=Not Visualizar)
    End Sub

End Class
