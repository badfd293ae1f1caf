Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' The documents report (Tela_Rel_Documentos): the statement of the customers (their receivable accounts still open),
''' of the suppliers (their payable accounts still open) or of the customers' account book (the open accounts of the
''' account book), each under its customer / supplier by due date with what is left to pay; or the transfer receipt (the
''' items of the transfers between branches effected and not yet received, under each transfer, to be signed).
''' Pesquisar_Documentos reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Documentos_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>One open account of the statement.</summary>
    Public Class Linha_Extrato
        Public Property Cli_For As String
        Public Property Descricao As String
        Public Property Data_Emissao As Date?
        Public Property Data_Vencimento As Date?
        Public Property Valor As Decimal
        Public Property Valor_Pago As Decimal
        Public Property Saldo As Decimal
    End Class

    ''' <summary>One item of a transfer on the transfer receipt.</summary>
    Public Class Linha_Recibo_Transferencia
        Public Property Transferencia As String
        Public Property Codigo As String
        Public Property Nome As String
        Public Property Quantidade As Decimal
    End Class

    ''' <summary>The reports offered, and the one chosen.</summary>
    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Documentos() = {Tipo_Relatorios_Documentos.Extrato_Cliente, Tipo_Relatorios_Documentos.Extrato_Fornecedor, Tipo_Relatorios_Documentos.Conta_Cliente, Tipo_Relatorios_Documentos.Recibo_Transferencia}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Documentos = Tipo_Relatorios_Documentos.Extrato_Cliente

    ''' <summary>The accounts read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Extrato)
    Public Property Linhas_Recibo As New List(Of Linha_Recibo_Transferencia)

    ''' <summary>The open accounts as the statement lists them: by customer / supplier, then due date, with what is left of each.</summary>
    Public Shared Function Extrato(Contas As IEnumerable(Of Tuple(Of Cli_For, Financeiro_Contas))) As List(Of Linha_Extrato)
        Return Contas.Select(Function(C) New Linha_Extrato With {
                   .Cli_For = C.Item1.Codigo & " - " & C.Item1.Nome, .Descricao = C.Item2.Descricao,
                   .Data_Emissao = C.Item2.Data_Emissao, .Data_Vencimento = C.Item2.Data_Vencimento,
                   .Valor = C.Item2.Valor_Total, .Valor_Pago = C.Item2.Valor_Pago, .Saldo = C.Item2.Valor_Total - C.Item2.Valor_Pago}).
               Where(Function(L) L.Saldo <> 0).
               OrderBy(Function(L) L.Cli_For).ThenBy(Function(L) If(L.Data_Vencimento, Date.MaxValue)).ToList()
    End Function

    ''' <summary>The transfer that heads its items on the receipt: its number, the branches it goes from and to, and its day.</summary>
    Public Shared Function Titulo_Transferencia(Transferencia As Movimento_Transferencias, Origem As String, Destino As String) As String
        Return "Nº " & Transferencia.Numero & " - " & Origem & " para " & Destino &
               If(Transferencia.Data_Transferencia.HasValue, " - " & Transferencia.Data_Transferencia.Value.ToString("dd/MM/yyyy"), "")
    End Function

    ''' <summary>The items (not deleted) of the transfers effected and not yet received (of movements not deleted), each transfer's in order.</summary>
    Private Shared Function Recibo_Transferencia(Contexto As S9DbContext) As List(Of Linha_Recibo_Transferencia)
        Dim Efetivada = Classe_Movimento_Transferencias.Codigo(Enumerador.Situacao_Transferencia.Efetivada)
        Dim Lidos = (From T In Contexto.Set(Of Movimento_Transferencias)().AsNoTracking()
                     Join M In Contexto.Set(Of Movimento)() On T.Ordem_Movimento Equals M.Ordem
                     Join Origem In Contexto.Set(Of Filiais)() On M.Ordem_Filial Equals Origem.Ordem
                     Join Destino In Contexto.Set(Of Filiais)() On T.Ordem_Filial_Para Equals Destino.Ordem
                     Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                     Where T.Situacao = Efetivada AndAlso T.Ordem_Movimento_Entrada = 0 AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida
                     Order By T.Ordem, I.Numero_Linha
                     Select T, De = Origem.Nome, Para = Destino.Nome, I.Codigo, I.Nome, I.Quantidade).ToList()
        Return Lidos.Select(Function(L) New Linha_Recibo_Transferencia With {.Transferencia = Titulo_Transferencia(L.T, L.De, L.Para),
                                                                             .Codigo = L.Codigo, .Nome = L.Nome, .Quantidade = L.Quantidade}).ToList()
    End Function

    ''' <summary>Reads the open accounts (or the transfers) of the report chosen; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Documentos()
        Dim Erro As Exception = Nothing
        Try
            Dim Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Extrato_Fornecedor, Pagar_Receber.Pagar, Pagar_Receber.Receber))
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Caderno = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Conta_Caderno)
            Dim Somente_Caderno = Tipo_Relatorio = Tipo_Relatorios_Documentos.Conta_Cliente
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                If Tipo_Relatorio = Tipo_Relatorios_Documentos.Recibo_Transferencia Then
                    Linhas_Recibo = Recibo_Transferencia(Contexto)
                Else
                    Dim Lidos = (From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                                 Join P In Contexto.Set(Of Cli_For)().AsNoTracking() On C.Ordem_Cli_For Equals P.Ordem
                                 Where C.Pagar_Receber = Tipo AndAlso C.Situacao = Aberto AndAlso (Not Somente_Caderno OrElse C.Tela_Origem = Caderno)
                                 Select P, C).ToList()
                    Linhas = Extrato(Lidos.Select(Function(L) Tuple.Create(L.P, L.C)))
                End If
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Lidas As IList = If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Recibo_Transferencia, CType(Linhas_Recibo, IList), Linhas)
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lidas.Count, Lidas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the accounts read, under each customer / supplier, with the totals.</summary>
    Public Sub Abrir_Relatorios()
        If Tipo_Relatorio = Tipo_Relatorios_Documentos.Recibo_Transferencia Then
            Dim Recibo As New Modelo_Relatorio("Recibo de Transferência") With {.Campo_Grupo = "Transferencia", .Titulo_Grupo = "Transferência: "}
            Recibo.Coluna("Codigo", "Código").Coluna("Nome", "Produto / Serviço").Coluna("Quantidade", "Quantidade", "N3", True)
            Recibo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
            Recibo.Filtro("Recebi os itens abaixo", "Assinatura: ________________________________________")
            Relatorio.Aplica_Imagem(Recibo.Imagem, Recibo.Imagem.Location, Recibo.Imagem.Size)
            Relatorio.Abrir(Linhas_Recibo, Recibo)
            Exit Sub
        End If
        Dim Titulo = If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Extrato_Fornecedor, "Extrato de Fornecedores",
                     If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Conta_Cliente, "Conta Caderno de Clientes", "Extrato de Clientes"))
        Dim Layout As New Modelo_Relatorio(Titulo) With {.Campo_Grupo = "Cli_For", .Titulo_Grupo = If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Extrato_Fornecedor, "Fornecedor", "Cliente")}
        Layout.Coluna("Descricao", "Descrição").Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
            Coluna("Valor", "Valor", "N2", True).Coluna("Valor_Pago", "Pago", "N2", True).Coluna("Saldo", "Saldo", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
