Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' The documents report (Tela_Rel_Documentos): the statement of the customers (their receivable accounts still open),
''' of the suppliers (their payable accounts still open) or of the customers' account book (the open accounts of the
''' account book), each under its customer / supplier by due date with what is left to pay. Pesquisar_Documentos
''' reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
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

    ''' <summary>The reports offered, and the one chosen.</summary>
    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Documentos() = {Tipo_Relatorios_Documentos.Extrato_Cliente, Tipo_Relatorios_Documentos.Extrato_Fornecedor, Tipo_Relatorios_Documentos.Conta_Cliente}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Documentos = Tipo_Relatorios_Documentos.Extrato_Cliente

    ''' <summary>The accounts read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Extrato)

    ''' <summary>The open accounts as the statement lists them: by customer / supplier, then due date, with what is left of each.</summary>
    Public Shared Function Extrato(Contas As IEnumerable(Of Tuple(Of Cli_For, Financeiro_Contas))) As List(Of Linha_Extrato)
        Return Contas.Select(Function(C) New Linha_Extrato With {
                   .Cli_For = C.Item1.Codigo & " - " & C.Item1.Nome, .Descricao = C.Item2.Descricao,
                   .Data_Emissao = C.Item2.Data_Emissao, .Data_Vencimento = C.Item2.Data_Vencimento,
                   .Valor = C.Item2.Valor_Total, .Valor_Pago = C.Item2.Valor_Pago, .Saldo = C.Item2.Valor_Total - C.Item2.Valor_Pago}).
               Where(Function(L) L.Saldo <> 0).
               OrderBy(Function(L) L.Cli_For).ThenBy(Function(L) If(L.Data_Vencimento, Date.MaxValue)).ToList()
    End Function

    ''' <summary>Reads the open accounts of the report chosen; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Documentos()
        Dim Erro As Exception = Nothing
        Try
            Dim Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Tipo_Relatorio = Tipo_Relatorios_Documentos.Extrato_Fornecedor, Pagar_Receber.Pagar, Pagar_Receber.Receber))
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Caderno = Tela_De_Origem.Conta_Caderno.ToString()
            Dim Somente_Caderno = Tipo_Relatorio = Tipo_Relatorios_Documentos.Conta_Cliente
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                             Join P In Contexto.Set(Of Cli_For)().AsNoTracking() On C.Ordem_Cli_For Equals P.Ordem
                             Where C.Pagar_Receber = Tipo AndAlso C.Situacao = Aberto AndAlso (Not Somente_Caderno OrElse C.Tela_Origem = Caderno)
                             Select P, C).ToList()
                Linhas = Extrato(Lidos.Select(Function(L) Tuple.Create(L.P, L.C)))
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the accounts read, under each customer / supplier, with the totals.</summary>
    Public Sub Abrir_Relatorios()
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
