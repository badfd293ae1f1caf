Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the services executed (concluded) in the service orders of a branch and period, of the service,
''' customer and technician chosen (all when none). Analitico lists them under the order's technician, Sintetico
''' one line per service of each technician. Pesquisar_Servicos_Executados reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Servicos_Executados_Relatorios
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Tecnico As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Combo_Tipo As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The services executed read by the last search.</summary>
    Public Property Lista As New List(Of Linha_OS_Servico)

    ''' <summary>Data_Inicial as the date field shows and takes it (dd/MM/yyyy; a text that is no date clears it).</summary>
    Public Property DatePicker_Data_Inicial As String
        Get
            Return Texto_Data(Data_Inicial)
        End Get
        Set(value As String)
            Data_Inicial = Ler_Data(value)
        End Set
    End Property

    ''' <summary>Data_Final as the date field shows and takes it.</summary>
    Public Property DatePicker_Data_Final As String
        Get
            Return Texto_Data(Data_Final)
        End Get
        Set(value As String)
            Data_Final = Ler_Data(value)
        End Set
    End Property

    Private Shared Function Texto_Data(Data As Date?) As String
        Return If(Data.HasValue, Data.Value.ToString("dd/MM/yyyy"), "")
    End Function

    Private Shared Function Ler_Data(Texto As String) As Date?
        Dim Data As Date
        If Date.TryParseExact(If(Texto, "").Trim(), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Data) Then Return Data
        Return Nothing
    End Function

    ''' <summary>A branch code that finds no branch is refused (Filial Acesso); branch and dates required.</summary>
    Public Sub Validar()
        Dim Codigo = Convert.ToString(Detalhe_Filial.Valor_Chave)
        If Chave_Filtro(Detalhe_Filial) = 0 AndAlso Codigo.Trim() <> "" Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>The services added up per technician and service (their quantity and total).</summary>
    Public Shared Function Por_Tecnico(Linhas As IEnumerable(Of Linha_OS_Servico)) As List(Of Linha_OS_Servico)
        Return (From L In Linhas Group L By L.Tecnico, L.Servico Into Do_Servico = Group Order By Tecnico, Servico
                Select New Linha_OS_Servico With {.Tecnico = Tecnico, .Servico = Servico, .Concluido = True, .Quantidade = Do_Servico.Sum(Function(X) X.Quantidade),
                                                  .Total = Do_Servico.Sum(Function(X) X.Total)}).ToList()
    End Function

    ''' <summary>The concluded services of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Servicos_Executados()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Lista = Classe_OS_Concluido_N_Concluido_Relatorio.Servicos(Linha_OS_Servico.Ler(Chave_Filtro(Detalhe_Filial), Data_Inicial.Value, Data_Final.Value, Chave_Filtro(Detalhe_Cliente),
                                                                                            Chave_Filtro(Detalhe_Produto), Chave_Filtro(Detalhe_Tecnico)), True).
                                                                    OrderBy(Function(L) L.Tecnico).ToList()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the services read: under their technician, or one line per service of each technician.</summary>
    Public Sub Abrir_Relatorios()
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Serviços Executados" & If(Sintetico, " - Sintético", ""))
        Layout.Campo_Grupo = "Tecnico"
        Layout.Titulo_Grupo = "Técnico: "
        If Sintetico Then
            Layout.Coluna("Servico", "Serviço").Coluna("Quantidade", "Qtde", "N2", True).Coluna("Total", "Total", "N2", True)
        Else
            Layout.Coluna("Numero", "OS").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Servico", "Serviço").
                Coluna("Quantidade", "Qtde", "N2", True).Coluna("Total", "Total", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = DatePicker_Data_Inicial & " a " & DatePicker_Data_Final})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Serviço", Detalhe_Produto.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Técnico", Detalhe_Tecnico.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Sintetico, Por_Tecnico(Lista), Lista), Layout)
    End Sub

End Class
