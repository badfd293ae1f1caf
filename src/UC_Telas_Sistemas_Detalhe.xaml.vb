' Shows one Log_Geral record in a panel that binds to itself. The back button and the Escape key
' both close it through the same hide call, which is given a callback that focuses the control
' supplied at construction.
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports System.Windows.Threading
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class UC_Telas_Sistemas_Detalhe
    Implements INotifyPropertyChanged

    Public Property Linha As Log_Geral
        Get
            Return _Linha
        End Get
        Set(ByVal value As Log_Geral)
            _Linha = value
            ' Raising the notification lets the bindings on Linha refresh when the record is
            ' replaced.
            Envia_Propriedade_Alterada("Linha")
        End Set
    End Property
    Private _Linha As Log_Geral
    Private _Retorno_Foco As Control


    Public Sub New(ByVal Item As Log_Geral, ByVal Retorno_Foco As Control)
        InitializeComponent()
        Linha = Item
        _Retorno_Foco = Retorno_Foco

        ' Binding to itself lets the XAML reach Linha directly.
        Me.DataContext = Me
    End Sub

    Public Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub Button_Voltar_Visualizar_Click() Handles Button_Voltar_Visualizar.Click
        ' The callback puts focus back on the control given to the constructor, which is the log
        ' list when this panel is opened from there.
        Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)
    End Sub

    Private Sub UC_Telas_Sistemas_Detalhe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Starting with focus inside the panel lets its KeyDown handler receive Escape.
        Button_Voltar_Visualizar.Focus()
    End Sub

    Private Sub UC_Telas_Sistemas_Detalhe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                ' Focuses the button first, then runs the same close path as a click.
                Button_Voltar_Visualizar.Focus()
                Button_Voltar_Visualizar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

End Class
