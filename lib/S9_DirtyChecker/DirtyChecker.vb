Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports S9_Funcoes

''' <summary>
''' Watches the fields of a screen (the text boxes, check boxes, combos, dates, pictures and lists under Container) and
''' tells when they hold unsaved changes: Start takes their values as saved, and DirtyChanged is raised whenever the
''' screen becomes dirty or clean again (the screens enable their save button with it). While Pausado, values written
''' by code become the saved ones. Confirma_Cancelar_Alteracoes asks before unsaved changes are lost.
''' </summary>
Public Class DirtyChecker

    Public Event DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs)

    Private Shared ReadOnly _Checkers As New List(Of WeakReference(Of DirtyChecker))

    Private ReadOnly _Memoria As New Memoria_Valores
    Private _Container As DependencyObject
    Private _Dirty As Boolean
    Private _Forcado As Boolean
    Private _Lido As Boolean

    ''' <summary>Marks a control as changed (or not) for the checker watching it.</summary>
    Public Shared ReadOnly IsItemDirtyProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("IsItemDirty", GetType(Boolean), GetType(DirtyChecker),
                                            New PropertyMetadata(False, AddressOf Item_Marcado))

    ''' <summary>False leaves a control (and what is inside it) out of the checking.</summary>
    Public Shared ReadOnly EnabledProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Enabled", GetType(Boolean), GetType(DirtyChecker), New PropertyMetadata(True))

    Public Shared Sub SetIsItemDirty(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(IsItemDirtyProperty, Valor)
    End Sub

    Public Shared Function GetIsItemDirty(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(IsItemDirtyProperty))
    End Function

    Public Shared Sub SetEnabled(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(EnabledProperty, Valor)
    End Sub

    Public Shared Function GetEnabled(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(EnabledProperty))
    End Function

    Private Shared Sub Item_Marcado(Elemento As DependencyObject, e As DependencyPropertyChangedEventArgs)
        SyncLock _Checkers
            For Each Referencia As WeakReference(Of DirtyChecker) In _Checkers.ToList()
                Dim Checker As DirtyChecker = Nothing
                If Referencia.TryGetTarget(Checker) AndAlso Checker._Memoria.Contem(Elemento) Then Checker.Verifica_DirtyCheck(True)
            Next
        End SyncLock
    End Sub

    Public Sub New()
        SyncLock _Checkers
            _Checkers.RemoveAll(Function(R) Not R.TryGetTarget(Nothing))
            _Checkers.Add(New WeakReference(Of DirtyChecker)(Me))
        End SyncLock
    End Sub

#Region "Propriedades"

    ''' <summary>The element whose fields are watched.</summary>
    Public Property Container As DependencyObject
        Get
            Return _Container
        End Get
        Set(value As DependencyObject)
            If value Is _Container Then Exit Property
            If _Container IsNot Nothing Then Desligar(_Container)
            _Container = value
            _Memoria.Limpar()
            _Lido = False
            If _Container IsNot Nothing Then Ligar(_Container)
        End Set
    End Property

    ''' <summary>While True, changes are taken as saved values instead of edits.</summary>
    Public Property Pausado As Boolean

    ''' <summary>False stops the checking (nothing counts as an edit and no event is raised).</summary>
    Public Property Ativo As Boolean = True

    ''' <summary>Whether replacing a list's ItemsSource counts as an edit.</summary>
    Public Property Verificar_ItemsSourceChanged As Boolean = True

    ''' <summary>True while the fields hold unsaved changes; setting True forces the screen dirty.</summary>
    Public Property IsDirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)
            _Forcado = value
            If value Then
                Definir(True)
            Else
                Verifica_DirtyCheck(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
    End Property

#End Region

#Region "Início e leitura"

    ''' <summary>Takes the current values of the fields as saved ones and starts watching: the screen is clean.</summary>
    Public Sub Start()
        Pausado = False
        _Forcado = False
        _Memoria.Limpar()
        If _Container IsNot Nothing Then Ler(_Container, True)
        _Lido = _Container IsNot Nothing
        _Dirty = False
        Envia_DirtyChanged(False)
    End Sub

    ''' <summary>Reads the fields under Container now (those not yet known take their current value as saved) and
    ''' resumes the checking, so what code changes next counts as an edit. Reler also reads again when already read.</summary>
    Public Sub Forcar_Carregar(Optional Reler As Boolean = False)
        Pausado = False
        If _Container Is Nothing OrElse (_Lido AndAlso Not Reler) Then Exit Sub
        Ler(_Container, False)
        _Lido = True
    End Sub

    ''' <summary>Prepares the checker for a change made by code next (a path or a list filled by a dialog): the fields
    ''' are read and the checking is resumed, so that change counts as an edit.</summary>
    Public Sub PreviewEventos()
        Forcar_Carregar(True)
    End Sub

    ''' <summary>Adds the fields under Elemento to the checking. Como_Base: fields already known also take their
    ''' current value as saved. Enviar_Evento: DirtyChanged is raised when the state changes.</summary>
    Public Sub Ler_Container(Elemento As DependencyObject, Optional Como_Base As Boolean = True, Optional Enviar_Evento As Boolean = True)
        If Elemento Is Nothing Then Exit Sub
        Ler(Elemento, Como_Base)
        If Enviar_Evento Then Verifica_DirtyCheck(True)
    End Sub

    ''' <summary>Adds a picture to the checking. Como_Base: its current picture is taken as saved; otherwise a picture
    ''' already known counts as changed when it differs from the saved one.</summary>
    Public Sub Ler_Imagem(Imagem As Image, Optional Como_Base As Boolean = False)
        If Imagem Is Nothing Then Exit Sub
        If Not _Memoria.Contem(Imagem) Then Vigiar(Imagem)
        If Como_Base OrElse Pausado OrElse Not _Memoria.Contem(Imagem) Then
            _Memoria.Definir_Base(Imagem, Ler_Valor(Imagem))
        End If
        Verifica_DirtyCheck(True)
    End Sub

    ''' <summary>Forgets the saved values: the current ones become saved and the screen is clean.</summary>
    Public Sub LimparMemoriaDirty()
        _Forcado = False
        For Each Campo As Object In _Memoria.Campos
            _Memoria.Definir_Base(Campo, Ler_Valor(DirectCast(Campo, DependencyObject)))
            If TypeOf Campo Is DependencyObject Then DirectCast(Campo, DependencyObject).ClearValue(IsItemDirtyProperty)
        Next
        Definir(False)
    End Sub

    Private Sub Ler(Elemento As DependencyObject, Como_Base As Boolean)
        Dim Vistos As New HashSet(Of DependencyObject)
        Dim Pendentes As New Stack(Of DependencyObject)
        Pendentes.Push(Elemento)
        While Pendentes.Count > 0
            Dim Atual As DependencyObject = Pendentes.Pop()
            If Not Vistos.Add(Atual) OrElse Not GetEnabled(Atual) Then Continue While
            If Campo_Vigiado(Atual) Then
                If Not _Memoria.Contem(Atual) Then Vigiar(Atual)
                If Como_Base Then
                    _Memoria.Definir_Base(Atual, Ler_Valor(Atual))
                Else
                    _Memoria.Registrar(Atual, Ler_Valor(Atual))
                End If
                Continue While
            End If
            For Each Filho As Object In LogicalTreeHelper.GetChildren(Atual)
                If TypeOf Filho Is DependencyObject Then Pendentes.Push(DirectCast(Filho, DependencyObject))
            Next
            If TypeOf Atual Is Visual Then
                For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(Atual) - 1
                    Pendentes.Push(VisualTreeHelper.GetChild(Atual, i))
                Next
            End If
        End While
    End Sub

    Private Shared Function Campo_Vigiado(Elemento As DependencyObject) As Boolean
        Return TypeOf Elemento Is TextBoxBase OrElse TypeOf Elemento Is PasswordBox OrElse TypeOf Elemento Is ToggleButton OrElse
               TypeOf Elemento Is ComboBox OrElse TypeOf Elemento Is DatePicker OrElse TypeOf Elemento Is Image OrElse
               TypeOf Elemento Is ListBox OrElse TypeOf Elemento Is DataGrid
    End Function

    ''' <summary>The value of a field as the checker compares it.</summary>
    Private Function Ler_Valor(Campo As DependencyObject) As Object
        If TypeOf Campo Is TextBox Then Return DirectCast(Campo, TextBox).Text
        If TypeOf Campo Is RichTextBox Then
            Dim R As RichTextBox = DirectCast(Campo, RichTextBox)
            Return New Documents.TextRange(R.Document.ContentStart, R.Document.ContentEnd).Text
        End If
        If TypeOf Campo Is PasswordBox Then Return DirectCast(Campo, PasswordBox).Password
        If TypeOf Campo Is ToggleButton Then Return DirectCast(Campo, ToggleButton).IsChecked
        If TypeOf Campo Is ComboBox Then
            Dim C As ComboBox = DirectCast(Campo, ComboBox)
            Return New Object() {C.SelectedItem, If(C.IsEditable, C.Text, Nothing)}
        End If
        If TypeOf Campo Is DatePicker Then Return DirectCast(Campo, DatePicker).SelectedDate
        If TypeOf Campo Is Image Then Return DirectCast(Campo, Image).Source
        If TypeOf Campo Is ItemsControl Then
            Dim L As ItemsControl = DirectCast(Campo, ItemsControl)
            Return New Object() {L.Items.Count, If(Verificar_ItemsSourceChanged, L.ItemsSource, Nothing)}
        End If
        Return Nothing
    End Function

#End Region

#Region "Eventos dos campos"

    Private Sub Ligar(Elemento As DependencyObject)
        Dim U As UIElement = TryCast(Elemento, UIElement)
        If U Is Nothing Then Exit Sub
        U.AddHandler(TextBoxBase.TextChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(PasswordBox.PasswordChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(ToggleButton.IndeterminateEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(Selector.SelectionChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        U.AddHandler(DatePicker.SelectedDateChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado), True)
        Dim FE As FrameworkElement = TryCast(Elemento, FrameworkElement)
        If FE IsNot Nothing Then AddHandler FE.Loaded, AddressOf Container_Carregado
    End Sub

    Private Sub Desligar(Elemento As DependencyObject)
        Dim U As UIElement = TryCast(Elemento, UIElement)
        If U Is Nothing Then Exit Sub
        U.RemoveHandler(TextBoxBase.TextChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(PasswordBox.PasswordChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(ToggleButton.IndeterminateEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(Selector.SelectionChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        U.RemoveHandler(DatePicker.SelectedDateChangedEvent, New RoutedEventHandler(AddressOf Campo_Alterado))
        Dim FE As FrameworkElement = TryCast(Elemento, FrameworkElement)
        If FE IsNot Nothing Then RemoveHandler FE.Loaded, AddressOf Container_Carregado
    End Sub

    ''' <summary>Fields created by templates exist only once the container is loaded: they are read then.</summary>
    Private Sub Container_Carregado(sender As Object, e As RoutedEventArgs)
        If _Lido AndAlso _Container IsNot Nothing Then Ler(_Container, False)
    End Sub

    ''' <summary>Pictures and lists tell their changes through their own events.</summary>
    Private Sub Vigiar(Campo As DependencyObject)
        If TypeOf Campo Is Image Then
            DependencyPropertyDescriptor.FromProperty(Image.SourceProperty, GetType(Image)).AddValueChanged(Campo, AddressOf Valor_Alterado)
        ElseIf TypeOf Campo Is ItemsControl AndAlso Not TypeOf Campo Is ComboBox Then
            Dim L As ItemsControl = DirectCast(Campo, ItemsControl)
            AddHandler DirectCast(L.Items, INotifyCollectionChanged).CollectionChanged, Sub() Recebeu(L)
            DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, GetType(ItemsControl)).AddValueChanged(L, AddressOf Valor_Alterado)
            If TypeOf L Is DataGrid Then
                AddHandler DirectCast(L, DataGrid).CellEditEnding,
                    Sub(s, a)
                        If a.Cancel OrElse a.EditAction <> DataGridEditAction.Commit OrElse Pausado OrElse Not Ativo Then Exit Sub
                        _Forcado = True
                        Definir(True)
                    End Sub
            End If
        End If
    End Sub

    Private Sub Valor_Alterado(sender As Object, e As EventArgs)
        Recebeu(TryCast(sender, DependencyObject))
    End Sub

    Private Sub Campo_Alterado(sender As Object, e As RoutedEventArgs)
        ' The change may come from a part inside a field (the text box of an editable combo): the field is the
        ' nearest known element above it.
        Dim Atual As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
        While Atual IsNot Nothing AndAlso Not _Memoria.Contem(Atual) AndAlso Atual IsNot _Container
            Atual = If(TypeOf Atual Is Visual, VisualTreeHelper.GetParent(Atual), LogicalTreeHelper.GetParent(Atual))
        End While
        If Atual IsNot Nothing AndAlso _Memoria.Contem(Atual) Then Recebeu(Atual)
        ' A box typed in a list's row changes no value of the list itself: like a grid's edited cell, it makes the screen dirty.
        If TypeOf Atual Is ListBox AndAlso TypeOf e.OriginalSource Is TextBoxBase AndAlso DirectCast(e.OriginalSource, UIElement).IsKeyboardFocused AndAlso Not Pausado AndAlso Ativo Then _Forcado = True : Definir(True)
    End Sub

    Private Sub Recebeu(Campo As DependencyObject)
        If Campo Is Nothing Then Exit Sub
        If Not _Memoria.Recebeu_Valor(Campo, Ler_Valor(Campo), Pausado OrElse Not Ativo) Then Exit Sub
        If Not Pausado AndAlso Ativo Then Verifica_DirtyCheck(True)
    End Sub

#End Region

#Region "Estado"

    ''' <summary>Compares the fields with their saved values now; Enviar_Evento raises DirtyChanged when the state changed.</summary>
    Public Function Verifica_DirtyCheck(Optional Enviar_Evento As Boolean = True) As DirtyChangedEventArgs
        Dim Sujo As Boolean = _Forcado OrElse
                              _Memoria.Algum_Alterado(Function(C) Ler_Valor(DirectCast(C, DependencyObject))) OrElse
                              _Memoria.Campos.Any(Function(C) GetIsItemDirty(DirectCast(C, DependencyObject)))
        If Enviar_Evento Then
            Definir(Sujo)
        End If
        Return New DirtyChangedEventArgs(Sujo)
    End Function

    ''' <summary>Checks the fields again after code changed them without their own events (rows of a list updated).</summary>
    Public Sub Verifica_Controle_Alterado()
        If Pausado OrElse Not Ativo Then Exit Sub
        Verifica_DirtyCheck(True)
    End Sub

    ''' <summary>Raises DirtyChanged with the given state, which becomes the current one.</summary>
    Public Sub Envia_DirtyChanged(Dirty As Boolean)
        _Dirty = Dirty
        If Not Dirty Then _Forcado = False
        If Ativo Then RaiseEvent DirtyChanged(_Container, New DirtyChangedEventArgs(Dirty))
    End Sub

    Private Sub Definir(Sujo As Boolean)
        If Sujo = _Dirty Then Exit Sub
        Envia_DirtyChanged(Sujo)
    End Sub

    ''' <summary>
    ''' With no unsaved changes returns True at once. Otherwise asks (Mensagem, "Sim"/"Não", "Não" by default) and
    ''' returns True when the user agrees to lose them; with Reiniciar the checker then starts again (clean). On "Não"
    ''' the focus goes back to Retorno_Foco and False is returned.
    ''' </summary>
    Public Function Confirma_Cancelar_Alteracoes(Optional Retorno_Foco As Object = Nothing,
                                                 Optional Mensagem As String = "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                                 Optional Reiniciar As Boolean = True) As Boolean
        If Not Verifica_DirtyCheck(False).Dirty Then Return True
        Dim Resposta As String = Dialogo_Modal.Mostrar("Atenção", Mensagem, Nothing, New String() {"Sim", "Não"},
                                                       New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                                       Tamanhos_Dialogo_Modal.Medio)
        If Resposta = "Sim" Then
            If Reiniciar Then Start()
            Return True
        End If
        Dim Foco As UIElement = TryCast(Retorno_Foco, UIElement)
        If Foco IsNot Nothing Then Foco.Focus()
        Return False
    End Function

#End Region

End Class
