Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The payment booklet of a sale (the exit of that number in the branch): its installments to receive of the kind
''' Carnê, by due date, each with the code its bar code carries (the account's key, as the cashier reads it back).
''' Atualiza_Carnes reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio
    Inherits BindableBase

    Private ReadOnly _Sequencia As Integer
    Private ReadOnly _Ordem_Filial As Integer

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public Sub New(Sequencia As Integer, Ordem_Filial As Integer)
        _Sequencia = Sequencia
        _Ordem_Filial = Ordem_Filial
    End Sub

    ''' <summary>The installments read by Atualiza_Carnes.</summary>
    Public Property Lista As New List(Of Linha_Carne_Codigo_Barras)

    ''' <summary>
    ''' The booklet lines of the installments (in due date order), numbered "n/total", with the account's key as bar code and
    ''' the account's customer (Clientes: the code and name of each Ordem_Cli_For).
    ''' </summary>
    Public Shared Function Montar_Linhas(Contas As IEnumerable(Of Financeiro_Contas), Sequencia As Integer, Optional Clientes As IDictionary(Of Integer, String) = Nothing) As List(Of Linha_Carne_Codigo_Barras)
        Dim Ordenadas = Contas.OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem).ToList()
        Return Ordenadas.Select(Function(C, I) New Linha_Carne_Codigo_Barras With {
                                    .Parcela = (I + 1) & "/" & Ordenadas.Count, .Vencimento = C.Data_Vencimento, .Valor = C.Valor_Total,
                                    .Cliente = If(Clientes IsNot Nothing AndAlso Clientes.ContainsKey(C.Ordem_Cli_For), Clientes(C.Ordem_Cli_For), C.Codigo_Cliente), .Documento = CStr(Sequencia), .Codigo_Barras = C.Ordem.ToString("D12")}).ToList()
    End Function

    ''' <summary>The code and name of the customer of each account, by its Ordem_Cli_For.</summary>
    Friend Shared Function Clientes_Das_Contas(Contexto As S9DbContext, Contas As IEnumerable(Of Financeiro_Contas)) As Dictionary(Of Integer, String)
        Dim Ordens_Cli = Contas.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
        Return Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(P) Ordens_Cli.Contains(P.Ordem)).ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome)
    End Function

    ''' <summary>Reads the booklet installments of the sale; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Atualiza_Carnes()
        Dim Erro As Exception = Nothing
        Try
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Carnes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
            Dim Sequencia = _Sequencia, Filial = _Ordem_Filial
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Venda = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Sequencia = Sequencia AndAlso M.Ordem_Filial = Filial AndAlso M.Entrada_Saida = Saida)
                Dim Ordem_Pai = If(Venda Is Nothing, -1, Venda.Ordem_Financeiro)
                Dim Contas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                    Where(Function(C) Ordem_Pai > 0 AndAlso C.Ordem_Pai = Ordem_Pai AndAlso C.Pagar_Receber = Receber AndAlso Carnes.Contains(C.Tipo)).ToList()
                Lista = Montar_Linhas(Contas, Sequencia, Clientes_Das_Contas(Contexto, Contas))
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the booklet of the installments read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Carnê - Saída " & _Sequencia)
        Layout.Coluna("Parcela", "Parcela").Coluna("Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Cliente", "Cliente").
            Coluna("Valor", "Valor", "N2", True).Coluna("Codigo_Barras", "Código de Barras")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout, Titulo_Janela:="Carnês")
    End Sub

End Class
