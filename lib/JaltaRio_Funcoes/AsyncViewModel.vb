Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks

Namespace JaltaRio.ViewModel

    ''' <summary>
    ''' Base of the view models that load their data in the background: Executar runs the work,
    ''' keeps Ocupado True meanwhile and hands an error to Ocorreu_Erro instead of losing it.
    ''' </summary>
    Public MustInherit Class AsyncViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event Ocorreu_Erro(ex As Exception)

        Private _Ocupado As Boolean
        Public Property Ocupado As Boolean
            Get
                Return _Ocupado
            End Get
            Protected Set(value As Boolean)
                _Ocupado = value
                Envia_Propriedade_Alterada()
            End Set
        End Property

        Protected Sub Envia_Propriedade_Alterada(<CallerMemberName> Optional Propriedade As String = "")
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
        End Sub

        ''' <summary>Runs Trabalho; its error, if any, is raised as Ocorreu_Erro.</summary>
        Protected Async Function Executar(Trabalho As Func(Of Task)) As Task
            Ocupado = True
            Try
                Await Trabalho()
            Catch ex As Exception
                RaiseEvent Ocorreu_Erro(ex)
            Finally
                Ocupado = False
            End Try
        End Function

    End Class

End Namespace
