Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports JaltaRio_Funcoes.JaltaRio.ViewModel

''' <summary>
''' Base of the view models of the report screens that search in the background: Pesquisar checks
''' the filters (Validar), reads the rows (Buscar) off the screen's thread into Lista_Relatorio, takes
''' the date and time of printing (Data_Atual, the server's clock) and raises Pesquisar_Concluido,
''' on which the screen prints. An error goes to Ocorreu_Erro.
''' </summary>
Public MustInherit Class RelatorioViewModel(Of T)
    Inherits AsyncViewModel

    Public Event Pesquisar_Concluido()

    Private _Lista_Relatorio As New ObservableCollection(Of T)
    Private _Data_Atual As Date?

    Public Property Lista_Relatorio As ObservableCollection(Of T)
        Get
            Return _Lista_Relatorio
        End Get
        Protected Set(value As ObservableCollection(Of T))
            _Lista_Relatorio = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>When the last search ran (the server's clock).</summary>
    Public Property Data_Atual As Date?
        Get
            Return _Data_Atual
        End Get
        Protected Set(value As Date?)
            _Data_Atual = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>Throws the validation error of a filter not filled or wrong.</summary>
    Protected MustOverride Sub Validar()

    ''' <summary>The rows of the report for the filters.</summary>
    Protected MustOverride Function Buscar() As IEnumerable(Of T)

    Public Function Pesquisar() As Task
        Return Executar(Async Function()
                            Validar()
                            Dim Linhas = Await Task.Run(Function() Buscar().ToList())
                            Data_Atual = S9_Ambiente.Ambiente.Data_Servidor
                            Lista_Relatorio = New ObservableCollection(Of T)(Linhas)
                            RaiseEvent Pesquisar_Concluido()
                        End Function)
    End Function

End Class
