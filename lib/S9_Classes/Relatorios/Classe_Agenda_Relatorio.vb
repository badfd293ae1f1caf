Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the contacts agenda (Agenda): the entries the user sees (Geral: his and those whose permissions list
''' him; Pessoal: only his), written between two dates, of the area chosen (all when none) and born in the month
''' chosen (0: any), by name or by city. Pesquisar_Agenda reads them and raises Pesquisa_Concluida;
''' Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Agenda_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Geral As String = "Geral"
    Public Const Pessoal As String = "Pessoal"
    Public Const Por_Nome As String = "Nome"
    Public Const Por_Cidade As String = "Cidade"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The active areas offered, and the one chosen (Nothing: all).</summary>
    Public ReadOnly Property Areas As New ObservableCollection(Of Agenda_Areas)
    Public Property Area As Agenda_Areas

    Public ReadOnly Property Lista_Tipos As String() = {Geral, Pessoal}
    Public Property Tipo As String = Geral
    ''' <summary>The birthday months offered (0: any month).</summary>
    Public ReadOnly Property Lista_Meses As Integer() = Enumerable.Range(0, 13).ToArray()
    Public Property Mes As Integer
    Public ReadOnly Property Lista_Ordem As String() = {Por_Nome, Por_Cidade}
    Public Property Ordem As String = Por_Nome

    ''' <summary>The entries read by the last search.</summary>
    Public Property Linhas As New List(Of Agenda)

    ''' <summary>Lists the active areas, by name.</summary>
    Public Sub Adiciona_Area()
        Areas.Clear()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each A In Contexto.Set(Of Agenda_Areas)().AsNoTracking().Where(Function(X) Not X.Inativo).OrderBy(Function(X) X.Nome).ToList()
                Areas.Add(A)
            Next
        End Using
    End Sub

    ''' <summary>The entries written in the period, of the area (0: all) and birthday month (0: any), in the order asked.</summary>
    Public Shared Function Escolher(Entradas As IEnumerable(Of Agenda), Inicio As Date, Fim As Date, Ordem_Area As Integer, Mes As Integer, Ordem As String) As List(Of Agenda)
        Dim Escolhidas = Entradas.Where(Function(A) A.Data_Cadastro.Date >= Inicio AndAlso A.Data_Cadastro.Date <= Fim AndAlso
                                                    (Ordem_Area = 0 OrElse A.Ordem_Area = Ordem_Area) AndAlso
                                                    (Mes = 0 OrElse (A.Nascimento.HasValue AndAlso A.Nascimento.Value.Month = Mes)))
        If Ordem = Por_Cidade Then Return Escolhidas.OrderBy(Function(A) A.Cidade).ThenBy(Function(A) A.Nome).ToList()
        Return Escolhidas.OrderBy(Function(A) A.Nome).ToList()
    End Function

    ''' <summary>Validates the period and reads the entries; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Agenda()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date
            Dim Ate = Fim.AddDays(1)
            Dim Usuario = Ordem_Usuario_Atual()
            Dim Somente_Dele = Tipo = Pessoal
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Permitidos = Contexto.Set(Of View_Agenda_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
                Linhas = Escolher(Contexto.Set(Of Agenda)().AsNoTracking().
                                  Where(Function(A) A.Data_Cadastro >= Inicio AndAlso A.Data_Cadastro < Ate AndAlso
                                                    (A.Ordem_Funcionario = Usuario OrElse (Not Somente_Dele AndAlso Permitidos.Contains(A.Ordem)))).ToList(),
                                  Inicio, Fim, If(Area Is Nothing, 0, Area.Ordem), Mes, Ordem)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the entries read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Agenda" & If(Tipo = Pessoal, " Pessoal", ""))
        Layout.Coluna("Nome", "Nome").Coluna("Telefone", "Telefone").Coluna("Cidade", "Cidade").Coluna("UF", "UF").
            Coluna("Email", "E-mail").Coluna("Nascimento", "Nascimento", "dd/MM/yyyy")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Area IsNot Nothing Then Layout.Filtro("Área", Area.Nome)
        If Mes <> 0 Then Layout.Filtro("Aniversariantes do mês", Mes)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
