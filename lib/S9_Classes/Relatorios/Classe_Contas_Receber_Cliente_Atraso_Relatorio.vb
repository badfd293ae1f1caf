Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the customers in arrears: the receivables of a branch still open whose due date falls in the
''' period and has passed, of the customer, customer class and bank account chosen (all when none), listed under each
''' customer with the days late and the customer's total. With a letter written (Texto_Cliente, kept in files by the
''' screen) each customer gets the letter with the accounts overdue, one page each, within the letter's margins (M_E,
''' M_D, M_S, M_I, in centimetres) kept per branch (Controlador_Configuracao). Pesquisar_Cliente_Atraso reads the accounts and raises
''' Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Contas_Receber_Cliente_Atraso_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Tela_Configuracoes As String = "CONTAS_RECEBER_CLIENTE_ATRASO"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private _Texto_Cliente As String = ""
    Private _Nome_Arquivo_Texto As String = ""
    Private _Controlador_Configuracao As Classe_Configuracoes

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes, Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Tipo As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The text of the letter to the customers in arrears.</summary>
    Public Property Texto_Cliente As String
        Get
            Return _Texto_Cliente
        End Get
        Set(value As String)
            SetProperty(_Texto_Cliente, value)
        End Set
    End Property

    Public Property Nome_Arquivo_Texto As String
        Get
            Return _Nome_Arquivo_Texto
        End Get
        Set(value As String)
            SetProperty(_Nome_Arquivo_Texto, value)
        End Set
    End Property

    ''' <summary>The settings of the screen in the current branch (the letter's margins), read on first use.</summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then
                Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
                _Controlador_Configuracao = New Classe_Configuracoes(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Filial,
                                                                     Tela_Configuracoes, "M_E,M_D,M_S,M_I", False, False)
            End If
            Return _Controlador_Configuracao
        End Get
    End Property

    ''' <summary>A margin of the letter in centimetres, as kept (Padrao when none is kept).</summary>
    Private Property Margem(Nome As String, Optional Padrao As Decimal? = Nothing) As Decimal?
        Get
            Dim Linha_Config = Controlador_Configuracao.Configuracao(Nome)
            Dim Valor As Decimal
            If Linha_Config Is Nothing OrElse Not Decimal.TryParse(Linha_Config.Valor, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, Valor) Then Return Padrao
            Return Valor
        End Get
        Set(value As Decimal?)
            Controlador_Configuracao.Configuracao(Nome) = New Configuracoes With {.Valor = If(value.HasValue, value.Value.ToString(Globalization.CultureInfo.InvariantCulture), Nothing)}
            Envia_Propriedade_Alterada(Nome)
        End Set
    End Property

    ''' <summary>Left margin of the letter.</summary>
    Public Property M_E As Decimal?
        Get
            Return Margem("M_E")
        End Get
        Set(value As Decimal?)
            Margem("M_E") = value
        End Set
    End Property

    ''' <summary>Right margin of the letter.</summary>
    Public Property M_D As Decimal?
        Get
            Return Margem("M_D")
        End Get
        Set(value As Decimal?)
            Margem("M_D") = value
        End Set
    End Property

    ''' <summary>Top margin of the letter (2 cm unless set).</summary>
    Public Property M_S As Decimal?
        Get
            Return Margem("M_S", 2D)
        End Get
        Set(value As Decimal?)
            Margem("M_S") = value
        End Set
    End Property

    ''' <summary>Bottom margin of the letter.</summary>
    Public Property M_I As Decimal?
        Get
            Return Margem("M_I")
        End Get
        Set(value As Decimal?)
            Margem("M_I") = value
        End Set
    End Property

    ''' <summary>The overdue accounts read by the last search, by customer and due date.</summary>
    Public Property Lista As New List(Of Linha_Cliente_Atraso)

    ''' <summary>Branch and period required.</summary>
    Public Sub Validar()
        If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>
    ''' The receivables of the branch still open, due in the period and before Hoje, of the customer, the customers of
    ''' the class (Clientes) and the bank account chosen.
    ''' </summary>
    Public Function Monta_Query(Contas As IQueryable(Of Financeiro_Contas), Clientes As IQueryable(Of Cli_For), Hoje As Date) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial), Cliente = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cliente), Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe_Cliente), Conta = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Tipo)
        Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        If Ate > Hoje.Date Then Ate = Hoje.Date
        Dim Consulta = Contas.Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso C.Ordem_Filial = Filial AndAlso
                                                C.Data_Vencimento >= De AndAlso C.Data_Vencimento < Ate AndAlso
                                                (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso (Conta = 0 OrElse C.Ordem_Conta_Bancaria = Conta))
        If Classe <> 0 Then Consulta = Consulta.Where(Function(C) Clientes.Any(Function(P) P.Ordem = C.Ordem_Cli_For AndAlso P.Ordem_Classe = Classe))
        Return Consulta
    End Function

    ''' <summary>The lines of the report: each account under its customer (Nomes by Ordem_Cli_For) with the days late at Hoje.</summary>
    Public Shared Function Montar_Linhas(Contas As IEnumerable(Of Financeiro_Contas), Nomes As IDictionary(Of Integer, String), Hoje As Date) As List(Of Linha_Cliente_Atraso)
        Return Contas.Select(Function(C) New Linha_Cliente_Atraso With {
                                 .Cliente = If(Nomes.ContainsKey(C.Ordem_Cli_For), Nomes(C.Ordem_Cli_For), If(C.Codigo_Cliente, "")), .Descricao = C.Descricao,
                                 .Data_Emissao = C.Data_Emissao, .Data_Vencimento = C.Data_Vencimento,
                                 .Dias_Atraso = CInt((Hoje.Date - C.Data_Vencimento.Value.Date).TotalDays), .Valor_Total = C.Valor_Total}).
                      OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data_Vencimento).ToList()
    End Function

    ''' <summary>The letter of each customer of the lines: the text, the accounts overdue one a line and their total.</summary>
    Public Shared Function Montar_Cartas(Linhas As IEnumerable(Of Linha_Cliente_Atraso), Texto As String) As List(Of Carta_Cliente_Atraso)
        Return (From L In Linhas Group L By L.Cliente Into Contas = Group
                Select New Carta_Cliente_Atraso With {
                    .Cliente = Cliente, .Carta = Texto, .Total = Contas.Sum(Function(C) C.Valor_Total),
                    .Contas = String.Join(vbCrLf, Contas.Select(Function(C) C.Data_Vencimento.Value.ToString("dd/MM/yyyy") & "  " & C.Descricao & "  " &
                                                                            C.Valor_Total.ToString("N2", New Globalization.CultureInfo("pt-BR"))))}).ToList()
    End Function

    ''' <summary>The margins of the letter's page (hundredths of an inch) from the margins in centimetres (a margin not set: 1 cm).</summary>
    Public Shared Function Margens_Carta(Esquerda As Decimal?, Direita As Decimal?, Superior As Decimal?, Inferior As Decimal?) As System.Drawing.Printing.Margins
        Dim Centesimos = Function(Centimetros As Decimal?) CInt(If(Centimetros, 1D) * 100 / 2.54D)
        Return New System.Drawing.Printing.Margins(Centesimos(Esquerda), Centesimos(Direita), Centesimos(Superior), Centesimos(Inferior))
    End Function

    ''' <summary>Validates the filters and reads the overdue accounts; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Cliente_Atraso()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Contas = Monta_Query(Contexto.Set(Of Financeiro_Contas)().AsNoTracking(), Contexto.Set(Of Cli_For)(), Date.Today).ToList()
                Dim Ordens = Contas.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
                Dim Nomes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).
                    ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome)
                Lista = Montar_Linhas(Contas, Nomes, Date.Today)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the accounts read under their customer with the total of each; with a letter written, the letters.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As Modelo_Relatorio
        Dim Linhas As IEnumerable = Lista
        If String.IsNullOrWhiteSpace(Texto_Cliente) Then
            Layout = New Modelo_Relatorio("Clientes em Atraso")
            Layout.Campo_Grupo = "Cliente"
            Layout.Titulo_Grupo = "Cliente: "
            Layout.Coluna("Descricao", "Descrição").Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
                Coluna("Dias_Atraso", "Dias em Atraso", "N0").Coluna("Valor_Total", "Valor", "N2", True)
            Layout.Cabecalho.Add(New Campo_Relatorio("Vencimento") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
            Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
            Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
            Layout.Filtro("Classe de Cliente", Detalhe_Classe_Cliente.Valor_Detalhe)
            Layout.Filtro("Conta Bancária", Detalhe_Tipo.Valor_Detalhe)
        Else
            Layout = New Relatorio_Carta_Cliente_Atraso() With {.Margens = Margens_Carta(M_E, M_D, M_S, M_I)}
            Linhas = Montar_Cartas(Lista, Texto_Cliente)
        End If
        Layout.Cabecalho.Insert(0, New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
