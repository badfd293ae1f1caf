' Fills a bound list from the database while the screen is being constructed. The query selects up
' to 100 Cli_For records with Codigo above 99999999 and projects each one into a
' Teste_DataGrid_OF_Doom row. Only the setter raises PropertyChanged, for a wholesale replacement
' of Lista. Rows added through Add rely on the collection's own change notifications.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports S9_Classe_Dados

''' <summary>
''' Lógica interna para Tela_DataGrid.xaml
''' </summary>
Public Class Tela_DataGrid
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    Dim _Lista As New ObservableCollection(Of Teste_DataGrid_OF_Doom)
    Public Property Lista As ObservableCollection(Of Teste_DataGrid_OF_Doom)
        Get
            Return _Lista
        End Get
        Set(value As ObservableCollection(Of Teste_DataGrid_OF_Doom))
            _Lista = value
            ' Replacing the whole collection needs this event, because bindings would otherwise
            ' keep showing the old instance.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Lista"))
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        Randomize()
        Dim ctx As S9DbContext = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
        ' The query is deferred, and Take(100) caps the row count before anything reaches the
        ' database.
        Dim Requerentes = (From Requerente In ctx.Set(Of Cli_For)()
                           Where Requerente.Codigo > 99999999
                           Select New Teste_DataGrid_OF_Doom With {.Codigo = Requerente.Codigo, .Nome = Requerente.Nome}).Take(100)

        ' ToList runs the query once and materialises the rows before they are added.
        For Each Requerente In Requerentes.ToList
            _Lista.Add(Requerente)
        Next

        ' DataContext is set after the list is already filled, so the first binding pass sees
        ' every row.
        DataContext = Me
    End Sub
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class

Public Class Teste_DataGrid_OF_Doom
    Property Codigo As Long
    Property Nome As String
End Class
