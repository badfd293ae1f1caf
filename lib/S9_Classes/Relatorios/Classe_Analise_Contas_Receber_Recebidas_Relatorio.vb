Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Analysis of the receivables by how late they are: per customer, the accounts to receive (open) or received
''' (Tipo) of the branch and sellers chosen (all when none) due in the period, spread over ranges of days late:
''' not late, up to each of the seven limits (Faixa_1 to Faixa_7, in days) and beyond the last one. An open account is
''' as late as the days from its due date to today; a received one, as the days from its due date to its payment.
''' Values shown with Casas_Decimais places. Abrir_Relatorio reads them (it may run off the screen's thread), and opens
''' the report, or tells what is wrong, on the application's thread.
''' </summary>
Public Class Classe_Analise_Contas_Receber_Recebidas_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Tipos
        A_Receber
        Recebidas
    End Enum

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The limits of the ranges of days late, in increasing order.</summary>
    Public Property Faixa_1 As Decimal = 15
    Public Property Faixa_2 As Decimal = 30
    Public Property Faixa_3 As Decimal = 45
    Public Property Faixa_4 As Decimal = 60
    Public Property Faixa_5 As Decimal = 90
    Public Property Faixa_6 As Decimal = 120
    Public Property Faixa_7 As Decimal = 180

    Public ReadOnly Property Lista_Casas_Decimais As Integer() = {0, 1, 2}
    Public Property Casas_Decimais As Integer = 2

    Public ReadOnly Property Lista_Tipos As Tipos() = {Tipos.A_Receber, Tipos.Recebidas}
    Public Property Tipo As Tipos = Tipos.A_Receber

    ''' <summary>The customers read by the last Abrir_Relatorio.</summary>
    Public Property Lista_Registros As New List(Of Linha_Analise_Contas_Receber)

    Private Function Limites() As Integer()
        Return {Faixa_1, Faixa_2, Faixa_3, Faixa_4, Faixa_5, Faixa_6, Faixa_7}.Select(Function(F) CInt(F)).ToArray()
    End Function

    ''' <summary>The range of an account Dias late: 0 when not late, else the first limit it does not pass (1 to 7), else 8.</summary>
    Public Shared Function Faixa(Dias As Integer, Limites As IList(Of Integer)) As Integer
        If Dias <= 0 Then Return 0
        For i = 0 To Limites.Count - 1
            If Dias <= Limites(i) Then Return i + 1
        Next
        Return Limites.Count + 1
    End Function

    Private Sub Validar()
        Validar_Periodo()
        Dim L = Limites()
        For i = 0 To L.Length - 1
            If L(i) <= 0 OrElse (i > 0 AndAlso L(i) <= L(i - 1)) Then
                Throw New Campo_Incorreto("Faixa " & (i + 1), "Os limites das faixas de dias devem ser positivos e crescentes.")
            End If
        Next
    End Sub

    ''' <summary>Reads the accounts of the filters and sums them per customer and range (Lista_Registros).</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Recebidas = Tipo = Tipos.Recebidas
        Dim Filial = Chave_Filtro(Detalhe_Filial), Vendedor1 = Chave_Filtro(Detalhe_Vendedor1), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2)
        Dim L = Limites(), Hoje = Date.Today
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Contas = (From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                          Group Join F In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals F.Ordem Into Clientes = Group
                          From F In Clientes.DefaultIfEmpty()
                          Where C.Pagar_Receber = Receber AndAlso ((Recebidas AndAlso C.Data_Pagamento IsNot Nothing) OrElse (Not Recebidas AndAlso C.Situacao = Aberto)) AndAlso
                                C.Data_Vencimento >= Inicio AndAlso C.Data_Vencimento < Fim AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso
                                (Vendedor1 = 0 OrElse C.Ordem_Vendedor1 = Vendedor1) AndAlso (Vendedor2 = 0 OrElse C.Ordem_Vendedor2 = Vendedor2)
                          Select C.Data_Vencimento, C.Data_Pagamento, C.Valor_Total, C.Valor_Pago, Codigo = F.Codigo, Nome = F.Nome).ToList()
            Dim Por_Cliente As New Dictionary(Of String, Linha_Analise_Contas_Receber)
            For Each C In Contas
                Dim Cliente = If(C.Codigo Is Nothing, "", C.Codigo & " - " & C.Nome)
                If Not Por_Cliente.ContainsKey(Cliente) Then Por_Cliente(Cliente) = New Linha_Analise_Contas_Receber With {.Cliente = Cliente}
                Dim Ate = If(Recebidas, C.Data_Pagamento.Value.Date, Hoje)
                Por_Cliente(Cliente).Somar(Faixa(CInt((Ate - C.Data_Vencimento.Value.Date).TotalDays), L), If(Recebidas, C.Valor_Pago, C.Valor_Total))
            Next
            Lista_Registros = Por_Cliente.Values.OrderBy(Function(X) X.Cliente).ToList()
        End Using
    End Sub

    ''' <summary>Reads the analysis and opens it; a wrong filter or a failure is told in a message instead.</summary>
    Public Sub Abrir_Relatorio()
        Dim Erro As Exception = Nothing
        Try
            Pesquisar()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Abrir As Action = Sub()
                                  If Erro IsNot Nothing Then
                                      S9_Funcoes.Dialogo_Modal.Mostrar(If(TypeOf Erro Is ValidacaoException, "Atenção", "Erro"), Erro.Message)
                                      Exit Sub
                                  End If
                                  Abrir_Analise()
                              End Sub
        If Application.Current IsNot Nothing AndAlso Not Application.Current.Dispatcher.CheckAccess() Then
            Application.Current.Dispatcher.Invoke(Abrir)
        Else
            Abrir()
        End If
    End Sub

    Private Sub Abrir_Analise()
        Dim L = Limites()
        Dim Formato = "N" & Math.Max(0, Math.Min(2, Casas_Decimais))
        Dim Layout As New Modelo_Relatorio("Análise de Contas " & If(Tipo = Tipos.Recebidas, "Recebidas", "a Receber")) With {.Paisagem = True}
        Layout.Coluna("Cliente", "Cliente").Coluna("Faixa_0", If(Tipo = Tipos.Recebidas, "Em dia", "A vencer"), Formato, True)
        For i = 0 To L.Length - 1
            Layout.Coluna("Faixa_" & (i + 1), If(i = 0, "1", CStr(L(i - 1) + 1)) & " a " & L(i) & " dias", Formato, True)
        Next
        Layout.Coluna("Faixa_8", "Mais de " & L(L.Length - 1) & " dias", Formato, True).Coluna("Total", "Total", Formato, True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Vencimento") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor1.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista_Registros, Layout)
    End Sub

End Class
