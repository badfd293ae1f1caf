Imports System.Runtime.CompilerServices

''' <summary>
''' Hides or shows the product description of the element given (a context menu's placement target) and turns
''' Ocultar_Descricao_Produto_Servico of the options on or off with it. In a grid the description is the row details
''' part of its rows: hidden, the rows keep their one-line height; another element goes to no height and back.
''' </summary>
Public Class Comando_Alternar_Altura
    Implements ICommand

    Private ReadOnly _Opcoes As Opcoes_Telas
    Private ReadOnly _Alturas_Anteriores As New ConditionalWeakTable(Of FrameworkElement, Object)

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New(Opcoes As Opcoes_Telas)
        _Opcoes = Opcoes
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Dim Ocultar As Boolean = Not _Opcoes.Ocultar_Descricao_Produto_Servico
        _Opcoes.Ocultar_Descricao_Produto_Servico = Ocultar

        Dim Elemento = TryCast(parameter, FrameworkElement)
        If Elemento Is Nothing Then Return

        Dim Anterior As Object = Nothing
        Dim Guardado As Boolean = _Alturas_Anteriores.TryGetValue(Elemento, Anterior)
        Dim Grade = TryCast(Elemento, DataGrid)

        If Ocultar Then
            If Not Guardado Then
                _Alturas_Anteriores.Add(Elemento, If(Grade IsNot Nothing, CObj(Grade.RowDetailsVisibilityMode), CObj(Elemento.Height)))
            End If
            If Grade IsNot Nothing Then
                Grade.RowDetailsVisibilityMode = DataGridRowDetailsVisibilityMode.Collapsed
            Else
                Elemento.Height = 0
            End If
        ElseIf Guardado Then
            _Alturas_Anteriores.Remove(Elemento)
            If Grade IsNot Nothing Then
                Grade.RowDetailsVisibilityMode = DirectCast(Anterior, DataGridRowDetailsVisibilityMode)
            Else
                Elemento.Height = CDbl(Anterior)
            End If
        End If
    End Sub

End Class
