Imports System.Windows

''' <summary>
''' Searches the logical tree: the nearest ancestor or descendant of a type.
''' </summary>
Public Module Arvore_Logica

    ''' <summary>
    ''' The nearest logical ancestor of Elemento that is a T, or Padrao when there is none.
    ''' </summary>
    Public Function Localiza_Logical_Parent(Of T As Class)(Elemento As DependencyObject, Optional Padrao As T = Nothing) As T
        If Elemento Is Nothing Then Return Padrao
        Dim Atual As DependencyObject = LogicalTreeHelper.GetParent(Elemento)
        While Atual IsNot Nothing
            If TypeOf Atual Is T Then Return DirectCast(CObj(Atual), T)
            Atual = LogicalTreeHelper.GetParent(Atual)
        End While
        Return Padrao
    End Function

    ''' <summary>
    ''' The first logical descendant of Elemento (breadth first, Elemento included) that is a T, or
    ''' Padrao.
    ''' </summary>
    Public Function Localiza_Logical_Child(Of T As Class)(Elemento As DependencyObject, Optional Padrao As T = Nothing) As T
        If Elemento Is Nothing Then Return Padrao
        Dim Fila As New Queue(Of Object)
        Fila.Enqueue(Elemento)
        While Fila.Count > 0
            Dim Atual = Fila.Dequeue()
            If TypeOf Atual Is T Then Return DirectCast(Atual, T)
            If TypeOf Atual Is DependencyObject Then
                For Each F In LogicalTreeHelper.GetChildren(DirectCast(Atual, DependencyObject))
                    Fila.Enqueue(F)
                Next
            End If
        End While
        Return Padrao
    End Function

End Module
