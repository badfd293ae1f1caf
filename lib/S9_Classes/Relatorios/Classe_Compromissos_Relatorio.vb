Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the appointments (View_Compromissos) whose start falls between two dates: all of them, or only the
''' current user's (Pessoais), by date or by subject. Pesquisar_Compromissos reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Compromissos_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Date.Today, Date.Today)
    End Sub

    Public Const Todos As String = "Todos"
    Public Const Pessoais As String = "Pessoais"
    Public Const Por_Data As String = "Data"
    Public Const Por_Assunto As String = "Assunto"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler


    Public ReadOnly Property Lista_Compromissos As String() = {Todos, Pessoais}
    Public ReadOnly Property Lista_Ordem As String() = {Por_Data, Por_Assunto}
    Public Property Compromissos As String = Todos
    Public Property Ordem As String = Por_Data

    ''' <summary>The appointments read by the last search.</summary>
    Public Property Linhas As New List(Of View_Compromissos)

    Public Sub Validar()
        Validar_Periodo()
    End Sub

    ''' <summary>The appointments starting in the period, of the employee when given (else all), in the order asked.</summary>
    Public Shared Function Escolher(Compromissos As IEnumerable(Of View_Compromissos), Inicio As Date, Fim As Date, Funcionario As Integer, Ordem As String) As List(Of View_Compromissos)
        Dim Escolhidos = Compromissos.Where(Function(C) C.Hora_Inicial.HasValue AndAlso C.Hora_Inicial.Value.Date >= Inicio AndAlso C.Hora_Inicial.Value.Date <= Fim AndAlso
                                                        (Funcionario = 0 OrElse C.Ordem_Funcionario = Funcionario))
        If Ordem = Por_Assunto Then Return Escolhidos.OrderBy(Function(C) C.Assunto).ThenBy(Function(C) C.Hora_Inicial).ToList()
        Return Escolhidos.OrderBy(Function(C) C.Hora_Inicial).ToList()
    End Function

    ''' <summary>Validates the period and reads the appointments; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Compromissos()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date
            Dim Ate = Fim.AddDays(1)
            Dim Usuario = Ambiente.Usuario_Atual.Instancia
            Dim Funcionario = If(Compromissos = Pessoais AndAlso Usuario IsNot Nothing, CInt(Usuario.Ordem), 0)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Linhas = Escolher(Contexto.Set(Of View_Compromissos)().AsNoTracking().Where(Function(C) C.Hora_Inicial >= Inicio AndAlso C.Hora_Inicial < Ate).ToList(),
                                  Inicio, Fim, Funcionario, Ordem)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the appointments read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Compromissos" & If(Compromissos = Pessoais, " Pessoais", ""))
        Layout.Coluna("Hora_Inicial", "Início", "dd/MM/yyyy HH:mm").Coluna("Hora_Final", "Fim", "dd/MM/yyyy HH:mm").Coluna("Assunto", "Assunto").Coluna("Descricao", "Descrição")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
