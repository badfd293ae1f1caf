Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The pending credit analysis (screen Tela_Analise_Credito_Pendente): the customers whose credit form waits for
''' analysis (Cli_For.Ficha_Credito_Pendente), by name. Pesquisar_Automaticamente lists them and, while
''' Remontar_Automaticamente is on and the automatic search is not cancelled, lists them again every
''' Intervalo_Minutos minutes.
''' </summary>
Public Class Classe_Analise_Credito_Pendente
    Inherits BindableBase

    Private WithEvents _Temporizador As DispatcherTimer

    Public ReadOnly Property Lista As New ObservableCollection(Of Ficha_Credito_Pendente)

    Private _Remontar_Automaticamente As Boolean
    Public Property Remontar_Automaticamente As Boolean
        Get
            Return _Remontar_Automaticamente
        End Get
        Set(value As Boolean)
            SetProperty(_Remontar_Automaticamente, value)
        End Set
    End Property

    Private _Cancela_Pesquisa_Automatica As Boolean
    Public Property Cancela_Pesquisa_Automatica As Boolean
        Get
            Return _Cancela_Pesquisa_Automatica
        End Get
        Set(value As Boolean)
            SetProperty(_Cancela_Pesquisa_Automatica, value)
            If value AndAlso _Temporizador IsNot Nothing Then _Temporizador.Stop()
        End Set
    End Property

    Public Property Intervalo_Minutos As Integer = 1

    ''' <summary>Lists the customers whose credit form waits for analysis.</summary>
    Public Sub Pesquisar()
        Dim Fichas As List(Of Ficha_Credito_Pendente)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Fichas = Contexto.Set(Of Cli_For)().Where(Function(C) C.Ficha_Credito_Pendente).OrderBy(Function(C) C.Nome).
                Select(Function(C) New With {C.Ordem, C.Codigo, C.Nome, C.Cidade, C.Limite_Credito}).ToList().
                Select(Function(C) New Ficha_Credito_Pendente With {.Ordem = C.Ordem, .Codigo = C.Codigo, .Nome = C.Nome, .Cidade = C.Cidade, .Limite_Credito = C.Limite_Credito}).ToList()
        End Using
        Lista.Clear()
        For Each Ficha In Fichas
            Lista.Add(Ficha)
        Next
    End Sub

    ''' <summary>Lists them now and, when Remontar_Automaticamente is on, again at each interval until cancelled.</summary>
    Public Sub Pesquisar_Automaticamente()
        Pesquisar()
        If Remontar_Automaticamente AndAlso Not Cancela_Pesquisa_Automatica Then
            If _Temporizador Is Nothing Then _Temporizador = New DispatcherTimer
            _Temporizador.Interval = TimeSpan.FromMinutes(Math.Max(1, Intervalo_Minutos))
            _Temporizador.Start()
        End If
    End Sub

    Private Sub _Temporizador_Tick(sender As Object, e As EventArgs) Handles _Temporizador.Tick
        If Cancela_Pesquisa_Automatica OrElse Not Remontar_Automaticamente Then
            _Temporizador.Stop()
        Else
            Pesquisar()
        End If
    End Sub

End Class
