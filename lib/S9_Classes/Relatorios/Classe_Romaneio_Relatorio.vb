Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The delivery list (romaneio): the deliveries of the sales (Movimento_Entrega), by own freight
''' (Detalhe_Frete), with the customer, the address to deliver to and the values. Filtered by the
''' freight, branch and seller chosen, and by the sales' dates or sequence numbers; a freight chosen
''' alone (the delivery screen's print) needs neither.
''' </summary>
Public Class Classe_Romaneio_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Nothing, Nothing)
    End Sub

    Private _Sequencia_Inicial As Integer?
    Private _Sequencia_Final As Integer?

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Frete As New Detalhes_Sub_Tabela(Of Frete)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Public Property Sequencia_Inicial As Integer?
        Get
            Return _Sequencia_Inicial
        End Get
        Set(value As Integer?)
            SetProperty(_Sequencia_Inicial, value)
        End Set
    End Property

    Public Property Sequencia_Final As Integer?
        Get
            Return _Sequencia_Final
        End Get
        Set(value As Integer?)
            SetProperty(_Sequencia_Final, value)
        End Set
    End Property

    ''' <summary>The deliveries read by the last search, by freight and sale.</summary>
    Public Property Linhas As New List(Of Linha_Romaneio)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' Without a freight, a period or a range of sequences is required: when a sequence is typed
    ''' both are, else both dates.
    ''' </summary>
    Public Sub Validar()
        If Ordem(Detalhe_Frete) <> 0 AndAlso Not Data_Inicial.HasValue AndAlso Not Sequencia_Inicial.HasValue AndAlso Not Sequencia_Final.HasValue Then Exit Sub
        If Sequencia_Inicial.HasValue OrElse Sequencia_Final.HasValue Then
            If Not Sequencia_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Sequencia Inicial", "O campo 'Sequência Inicial' deve ser preenchido.")
            If Not Sequencia_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Sequencia Final", "O campo 'Sequência Final' deve ser preenchido.")
        Else
            If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
            If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        End If
    End Sub

    ''' <summary>Validates the filters and reads the deliveries; Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Romaneio()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Frete_Escolhido = Ordem(Detalhe_Frete), Filial = Ordem(Detalhe_Filial), Vendedor = Ordem(Detalhe_Vendedor)
            Dim Por_Data = Data_Inicial.HasValue AndAlso Data_Final.HasValue
            Dim Inicio = If(Data_Inicial, New Date(1900, 1, 1)).Date, Fim = If(Data_Final, New Date(9998, 12, 31)).Date.AddDays(1)
            Dim Seq_De = If(Sequencia_Inicial, 0), Seq_Ate = If(Sequencia_Final, Integer.MaxValue)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidas = (From E In Contexto.Set(Of Movimento_Entrega)().AsNoTracking()
                             Join M In Contexto.Set(Of Movimento)() On E.Ordem_Movimento Equals M.Ordem
                             Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                             Group Join F In Contexto.Set(Of Frete)() On E.Ordem_Frete Equals F.Ordem Into Fretes = Group
                             From F In Fretes.DefaultIfEmpty()
                             Where (Frete_Escolhido = 0 OrElse E.Ordem_Frete = Frete_Escolhido) AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                                   (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso
                                   (Not Por_Data OrElse (M.Data >= Inicio AndAlso M.Data < Fim)) AndAlso M.Sequencia >= Seq_De AndAlso M.Sequencia <= Seq_Ate
                             Select New With {.Frete = If(F Is Nothing, "", F.Codigo & " - " & F.Nome), M.Data, M.Sequencia, .Cliente = C.Nome,
                                              E.Endereco, E.Numero, E.Complemento, E.Bairro, E.Cidade, E.Estado, E.Situacao, M.Preco_Final_Somado, E.Valor_Frete}).ToList()
                Linhas = Lidas.Select(Function(L) New Linha_Romaneio With {
                    .Frete = L.Frete, .Data = L.Data, .Sequencia = L.Sequencia, .Cliente = L.Cliente,
                    .Endereco = String.Join(", ", {L.Endereco, L.Numero, L.Complemento}.Where(Function(P) Not String.IsNullOrWhiteSpace(P))),
                    .Bairro = L.Bairro, .Cidade = L.Cidade & If(String.IsNullOrWhiteSpace(L.Estado), "", "/" & L.Estado), .Situacao = L.Situacao,
                    .Valor = L.Preco_Final_Somado, .Valor_Frete = L.Valor_Frete}).
                    OrderBy(Function(L) L.Frete).ThenBy(Function(L) L.Sequencia).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Opens the delivery list of the last search, a group per freight.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Romaneio de Entregas") With {.Campo_Grupo = "Frete", .Titulo_Grupo = "Frete: ", .Paisagem = True}
        Layout.Coluna("Sequencia", "Venda").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Endereco", "Endereço").
            Coluna("Bairro", "Bairro").Coluna("Cidade", "Cidade").Coluna("Valor", "Valor", "N2", True).Coluna("Valor_Frete", "Frete", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        If Data_Inicial.HasValue AndAlso Data_Final.HasValue Then
            Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        End If
        If Sequencia_Inicial.HasValue Then Layout.Cabecalho.Add(New Campo_Relatorio("Vendas") With {.Text = Sequencia_Inicial & " a " & Sequencia_Final})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
