Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The issue of bar code payment booklets (screen Tela_Emissao_Carne_Codigo_Barras): the open installments to
''' receive of the kind Carnê, of the branch and customer chosen, due in the period chosen (Utiliza_Data) or of the
''' sale of the sequence given, each booklet (the installments of one sale or account) numbered "n/total", with the
''' code its bar code carries (the account's key, as the cashier reads it back). Pesquisar_Emissao_Carne_Codigo_Barras
''' reads them and raises Pesquisa_Concluida; Grava_Numero_Carne keeps that code as the account's number (Nosso_Numero)
''' and prints the booklets.
''' </summary>
Public Class Classe_Emissao_Carne_Codigo_Barras_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The choices of Utiliza_Data: the period counts or not.</summary>
    Public ReadOnly Property Opcoes_Utiliza_Data As String() = {"Não", "Sim"}

    Private _Utiliza_Data As Integer
    ''' <summary>1: only the installments due from Data_De to Data_Ate.</summary>
    Public Property Utiliza_Data As Integer
        Get
            Return _Utiliza_Data
        End Get
        Set(value As Integer)
            SetProperty(_Utiliza_Data, value)
        End Set
    End Property

    Private _Data_De As Date?
    Public Property Data_De As Date?
        Get
            Return _Data_De
        End Get
        Set(value As Date?)
            SetProperty(_Data_De, value)
        End Set
    End Property

    Private _Data_Ate As Date?
    Public Property Data_Ate As Date?
        Get
            Return _Data_Ate
        End Get
        Set(value As Date?)
            SetProperty(_Data_Ate, value)
        End Set
    End Property

    Private _Sequencia As String
    ''' <summary>The sequence of the sale whose booklet is printed (empty: every sale).</summary>
    Public Property Sequencia As String
        Get
            Return _Sequencia
        End Get
        Set(value As String)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    ''' <summary>The layout the booklets print with (the log names it).</summary>
    Public ReadOnly Property Layout As Enum_Tipos_Layout = Enum_Tipos_Layout.Carne_PIMACO

    ''' <summary>The booklet lines read by the search.</summary>
    Public Property Lista As New List(Of Linha_Carne_Codigo_Barras)

    Private _Ordens_Contas As New List(Of Integer)

    ''' <summary>
    ''' The period is required when it counts (Data Inicial, Data Final); without a period a sale's sequence or a
    ''' customer is required (Núm. Sequência), so not every booklet of the company is printed at once.
    ''' </summary>
    Public Sub Validar()
        If Utiliza_Data = 1 Then
            If Not Data_De.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
            If Not Data_Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        ElseIf String.IsNullOrWhiteSpace(Sequencia) AndAlso Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cliente) = 0 Then
            Throw New Campo_Obrigatorio_Branco("Núm. Sequência")
        End If
        If Not String.IsNullOrWhiteSpace(Sequencia) AndAlso Not IsNumeric(Sequencia) Then Throw New Campo_Incorreto("Núm. Sequência", "Informe o número da sequência.")
    End Sub

    ''' <summary>
    ''' The booklet lines of the installments given: those of one sale or account (Ordem_Pai) make one booklet, in due
    ''' date order, numbered "n/total"; Documentos names each booklet's document (its sale's sequence), Clientes each
    ''' account's customer.
    ''' </summary>
    Public Shared Function Montar_Carnes(Contas As IEnumerable(Of Financeiro_Contas), Documentos As IDictionary(Of Integer, String), Optional Clientes As IDictionary(Of Integer, String) = Nothing) As List(Of Linha_Carne_Codigo_Barras)
        Dim Linhas As New List(Of Linha_Carne_Codigo_Barras)
        For Each Carne In Contas.GroupBy(Function(C) If(C.Ordem_Pai = 0, -C.Ordem, C.Ordem_Pai)).OrderBy(Function(G) G.Min(Function(C) C.Data_Vencimento))
            Dim Documento As String = Nothing
            If Documentos Is Nothing OrElse Not Documentos.TryGetValue(Carne.Key, Documento) Then Documento = CStr(Math.Abs(Carne.Key))
            For Each Linha In Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio.Montar_Linhas(Carne, 0, Clientes)
                Linha.Documento = Documento
                Linhas.Add(Linha)
            Next
        Next
        Return Linhas
    End Function

    ''' <summary>Reads the booklets of the filters (after Validar); Pesquisa_Concluida tells the end, or the error of the reading.</summary>
    Public Sub Pesquisar_Emissao_Carne_Codigo_Barras()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Carnes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
            Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial), Cliente = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cliente)
            Dim Com_Data = Utiliza_Data = 1
            Dim De = If(Data_De, Date.MinValue).Date, Ate = If(Data_Ate, Date.MaxValue).Date
            Dim Numero = If(String.IsNullOrWhiteSpace(Sequencia), 0, CInt(Sequencia))

            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Vendas = Contexto.Set(Of Movimento)().AsNoTracking().Where(Function(M) M.Entrada_Saida = Saida AndAlso M.Ordem_Financeiro <> 0)
                Dim Contas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                    Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso Carnes.Contains(C.Tipo) AndAlso
                                      (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso
                                      (Not Com_Data OrElse (C.Data_Vencimento >= De AndAlso C.Data_Vencimento <= Ate)))
                If Numero <> 0 Then
                    Dim Pais = Vendas.Where(Function(M) M.Sequencia = Numero AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial)).Select(Function(M) M.Ordem_Financeiro)
                    Contas = Contas.Where(Function(C) Pais.Contains(C.Ordem_Pai))
                End If
                Dim Lidas = Contas.ToList()
                Dim Ordens_Pai = Lidas.Select(Function(C) C.Ordem_Pai).Where(Function(O) O <> 0).Distinct().ToList()
                Dim Documentos = Vendas.Where(Function(M) Ordens_Pai.Contains(M.Ordem_Financeiro)).
                    Select(Function(M) New With {M.Ordem_Financeiro, M.Sequencia}).ToList().
                    GroupBy(Function(M) M.Ordem_Financeiro).ToDictionary(Function(G) G.Key, Function(G) CStr(G.First().Sequencia))
                Lista = Montar_Carnes(Lidas, Documentos, Classe_Emissao_Carne_Codigo_Barras_Saidas_Relatorio.Clientes_Das_Contas(Contexto, Lidas))
                _Ordens_Contas = Lidas.Select(Function(C) C.Ordem).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>
    ''' Keeps the code each installment's bar code carries as its number (Nosso_Numero, where it has none yet), then
    ''' prints the booklets read.
    ''' </summary>
    Public Sub Grava_Numero_Carne()
        Dim Ordens = _Ordens_Contas
        If Ordens.Count > 0 Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                    If String.IsNullOrWhiteSpace(Conta.Nosso_Numero) Then Conta.Nosso_Numero = Conta.Ordem.ToString("D12")
                Next
                Contexto.SaveChanges()
            End Using
        End If

        Dim Modelo As New Modelo_Relatorio("Carnês")
        Modelo.Coluna("Documento", "Documento").Coluna("Parcela", "Parcela").Coluna("Vencimento", "Vencimento", "dd/MM/yyyy").
            Coluna("Cliente", "Cliente").Coluna("Valor", "Valor", "N2", True).Coluna("Codigo_Barras", "Código de Barras")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo, Titulo_Janela:="Carnês")
    End Sub

End Class
