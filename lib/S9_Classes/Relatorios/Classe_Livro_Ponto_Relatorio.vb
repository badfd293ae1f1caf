Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the time book (Livro_Ponto): the days of the employee chosen (of every employee when none) between two
''' dates, with the times clocked and the hours worked (each period from its entry to its exit), by employee with
''' his total. Pesquisar_Livro_Ponto reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Livro_Ponto_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    ''' <summary>The days read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Livro_Ponto_Relatorio)

    ''' <summary>The minutes from Entrada to Saida ("HH:mm"); 0 when either is missing or the exit is not after the entry.</summary>
    Public Shared Function Minutos(Entrada As String, Saida As String) As Integer
        Dim De, Ate As TimeSpan
        If Not TimeSpan.TryParse(If(Entrada, "").Trim(), De) OrElse Not TimeSpan.TryParse(If(Saida, "").Trim(), Ate) OrElse Ate <= De Then Return 0
        Return CInt((Ate - De).TotalMinutes)
    End Function

    ''' <summary>The hours worked on a day: its morning, afternoon, night and extra periods added up.</summary>
    Public Shared Function Horas_Trabalhadas(Dia As Livro_Ponto) As Decimal
        Dim Total = Minutos(Dia.Entrada_Manha, Dia.Saida_Manha) + Minutos(Dia.Entrada_Tarde, Dia.Saida_Tarde) +
                    Minutos(Dia.Entrada_Noite, Dia.Saida_Noite) + Minutos(Dia.Entrada_Extra, Dia.Saida_Extra)
        Return Math.Round(Total / 60D, 2)
    End Function

    ''' <summary>Validates the period and reads the days; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Livro_Ponto()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Funcionario = CInt(If(Detalhe_Funcionario.Valor_Salvar, 0))
            Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Dias = (From L In Contexto.Set(Of Livro_Ponto)().AsNoTracking()
                            Join F In Contexto.Set(Of Funcionarios)().AsNoTracking() On L.Ordem_Funcionario Equals F.Ordem
                            Where L.Data >= De AndAlso L.Data < Ate AndAlso (Funcionario = 0 OrElse L.Ordem_Funcionario = Funcionario)
                            Order By F.Apelido, L.Data
                            Select L, Nome = F.Codigo & " - " & F.Apelido).ToList()
                Linhas = Dias.Select(Function(D) New Linha_Livro_Ponto_Relatorio With {
                                         .Funcionario = D.Nome, .Data = D.L.Data,
                                         .Entrada_Manha = D.L.Entrada_Manha, .Saida_Manha = D.L.Saida_Manha, .Entrada_Tarde = D.L.Entrada_Tarde, .Saida_Tarde = D.L.Saida_Tarde,
                                         .Entrada_Noite = D.L.Entrada_Noite, .Saida_Noite = D.L.Saida_Noite, .Entrada_Extra = D.L.Entrada_Extra, .Saida_Extra = D.L.Saida_Extra,
                                         .Horas = Horas_Trabalhadas(D.L)}).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the days read, under each employee with his total of hours.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Livro de Ponto") With {.Campo_Grupo = "Funcionario", .Titulo_Grupo = "Funcionário: ", .Paisagem = True}
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").
            Coluna("Entrada_Manha", "Entrada Manhã").Coluna("Saida_Manha", "Saída Manhã").Coluna("Entrada_Tarde", "Entrada Tarde").Coluna("Saida_Tarde", "Saída Tarde").
            Coluna("Entrada_Noite", "Entrada Noite").Coluna("Saida_Noite", "Saída Noite").Coluna("Entrada_Extra", "Entrada Extra").Coluna("Saida_Extra", "Saída Extra").
            Coluna("Horas", "Horas", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
