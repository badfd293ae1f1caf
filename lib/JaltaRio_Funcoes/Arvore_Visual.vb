Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Searches the visual tree: the nearest ancestor or descendant of a type, or all descendants of a
''' type.
''' </summary>
Public Module Arvore_Visual

    Private Function Pai_Visual(Elemento As DependencyObject) As DependencyObject
        If TypeOf Elemento Is Visual OrElse TypeOf Elemento Is Media3D.Visual3D Then
            Dim P = VisualTreeHelper.GetParent(Elemento)
            If P IsNot Nothing Then Return P
        End If
        ' Elements outside the visual tree (content elements, popups) continue through the logical
        ' tree.
        If TypeOf Elemento Is FrameworkElement Then Return DirectCast(Elemento, FrameworkElement).Parent
        If TypeOf Elemento Is FrameworkContentElement Then Return DirectCast(Elemento, FrameworkContentElement).Parent
        Return Nothing
    End Function

    ''' <summary>
    ''' The nearest ancestor of Elemento that is a T, or Padrao when there is none.
    ''' </summary>
    Public Function Localiza_Visual_Parent(Of T As Class)(Elemento As DependencyObject, Optional Padrao As T = Nothing) As T
        If Elemento Is Nothing Then Return Padrao
        Dim Atual As DependencyObject = Pai_Visual(Elemento)
        While Atual IsNot Nothing
            If TypeOf Atual Is T Then Return DirectCast(CObj(Atual), T)
            Atual = Pai_Visual(Atual)
        End While
        Return Padrao
    End Function

    Private Function Filhos(Elemento As DependencyObject) As IEnumerable(Of DependencyObject)
        Dim Lista As New List(Of DependencyObject)
        If TypeOf Elemento Is Visual OrElse TypeOf Elemento Is Media3D.Visual3D Then
            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
                Lista.Add(VisualTreeHelper.GetChild(Elemento, i))
            Next
        End If
        Return Lista
    End Function

    Private Function Visivel(Elemento As DependencyObject) As Boolean
        Return Not TypeOf Elemento Is UIElement OrElse DirectCast(Elemento, UIElement).Visibility = Visibility.Visible
    End Function

    ''' <summary>
    ''' The first descendant of Elemento (breadth first) that is a T; with Somente_Visiveis, hidden
    ''' branches are not searched.
    ''' </summary>
    Public Function Localiza_Visual_Child(Of T As Class)(Elemento As DependencyObject, Optional Somente_Visiveis As Boolean = False) As T
        If Elemento Is Nothing Then Return Nothing
        Dim Fila As New Queue(Of DependencyObject)(Filhos(Elemento))
        While Fila.Count > 0
            Dim Atual = Fila.Dequeue()
            If Somente_Visiveis AndAlso Not Visivel(Atual) Then Continue While
            If TypeOf Atual Is T Then Return DirectCast(CObj(Atual), T)
            For Each F In Filhos(Atual)
                Fila.Enqueue(F)
            Next
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' The descendants of Elemento that are of Tipo (or implement it), in tree order.
    ''' </summary>
    Public Function Localiza_Visual_Child(Elemento As DependencyObject, Tipo As Type) As IEnumerable(Of DependencyObject)
        Return Localiza_Visual_Children_Recursivo(Elemento, Tipo)
    End Function

    ''' <summary>
    ''' The direct visual children of Elemento that are of Tipo (or implement it).
    ''' </summary>
    Public Function Localiza_Visual_Children(Elemento As DependencyObject, Tipo As Type, Optional Filtro As Func(Of DependencyObject, Boolean) = Nothing) As IEnumerable(Of DependencyObject)
        Dim Lista As New List(Of DependencyObject)
        If Elemento Is Nothing Then Return Lista
        For Each F In Filhos(Elemento)
            If Tipo.IsInstanceOfType(F) AndAlso (Filtro Is Nothing OrElse Filtro(F)) Then Lista.Add(F)
        Next
        ' A container that only wraps its content (Border, ContentPresenter ...) is looked through.
        If Lista.Count = 0 Then
            For Each F In Filhos(Elemento)
                If Not Tipo.IsInstanceOfType(F) Then Lista.AddRange(Localiza_Visual_Children(F, Tipo, Filtro))
            Next
        End If
        Return Lista
    End Function

    ''' <summary>
    ''' Every descendant of Elemento that is of Tipo (or implements it), in tree order.
    ''' </summary>
    Public Function Localiza_Visual_Children_Recursivo(Elemento As DependencyObject, Tipo As Type, Optional Filtro As Func(Of DependencyObject, Boolean) = Nothing) As IEnumerable(Of DependencyObject)
        Dim Lista As New List(Of DependencyObject)
        Acumula(Elemento, Tipo, Filtro, Lista)
        Return Lista
    End Function

    Public Function Localiza_Visual_Children_Recursivo(Of T)(Elemento As DependencyObject, Optional Filtro As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)
        Return Localiza_Visual_Children_Recursivo(Elemento, GetType(T)).Cast(Of T)().Where(Function(X) Filtro Is Nothing OrElse Filtro(X)).ToList()
    End Function

    Private Sub Acumula(Elemento As DependencyObject, Tipo As Type, Filtro As Func(Of DependencyObject, Boolean), Lista As List(Of DependencyObject))
        If Elemento Is Nothing Then Exit Sub
        For Each F In Filhos(Elemento)
            If Tipo.IsInstanceOfType(F) AndAlso (Filtro Is Nothing OrElse Filtro(F)) Then Lista.Add(F)
            Acumula(F, Tipo, Filtro, Lista)
        Next
    End Sub

    ''' <summary>
    ''' Writes to the debug output how many visuals are under Elemento.
    ''' </summary>
    Public Sub Grava_VisualCount(Elemento As DependencyObject)
        Dim Total = Localiza_Visual_Children_Recursivo(Elemento, GetType(DependencyObject)).Count()
        Debug.Print(String.Format("{0}: {1} visuais", If(Elemento Is Nothing, "", Elemento.GetType().Name), Total))
    End Sub

End Module
