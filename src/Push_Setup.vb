' Defines an items control that gives every item a plain ContentControl container, and an attached
' Boolean property that scrolls an ItemsControl to newly added items. Setting AutoScroll to True
' subscribes a closure to the ItemsSource's CollectionChanged event and stores that closure in a
' private attached property. Setting it back to False reads the stored delegate so the same
' instance can be unsubscribed.
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls

Public Class GraficoItemsControl
    Inherits ItemsControl

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        ' A new ContentControl is created per item, because IsItemItsOwnContainerOverride reports
        ' no item as its own container.
        Return New ContentControl()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return False
    End Function

    Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
        MyBase.PrepareContainerForItemOverride(element, item)
    End Sub
End Class


Public Class ListBox_AutoScroll_Behavior


    ''' <summary>
    ''' The callback fires only when the value actually changes, so setting False on a control that
    ''' is already False does nothing.
    ''' </summary>
    Public Shared ReadOnly AutoScrollProperty As DependencyProperty = DependencyProperty.RegisterAttached("AutoScroll", GetType(Boolean), GetType(ListBox_AutoScroll_Behavior), New PropertyMetadata(False, New PropertyChangedCallback(AddressOf AutoScrollPropertyChanged)))

    ''' <summary>
    ''' Per-control storage of the subscribed delegate; RemoveHandler needs that exact instance.
    ''' </summary>
    Private Shared ReadOnly AutoScrollHandlerProperty As DependencyProperty = DependencyProperty.RegisterAttached("AutoScrollHandler", GetType(NotifyCollectionChangedEventHandler), GetType(ListBox_AutoScroll_Behavior), New PropertyMetadata(Nothing))



    Public Shared Function GetAutoScroll(ByVal element As DependencyObject) As Boolean


        If element Is Nothing Then

            Throw New ArgumentNullException("element")

        End If
        Return CBool(element.GetValue(AutoScrollProperty))

    End Function


    Public Shared Sub SetAutoScroll(ByVal element As DependencyObject, ByVal value As Boolean)


        If element Is Nothing Then

            Throw New ArgumentNullException("element")

        End If

        element.SetValue(AutoScrollProperty, value)

    End Sub


    Public Shared Sub AutoScrollPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)


        If d Is Nothing Then

            Return

        End If

        If Not TypeOf d Is ItemsControl Then
            Return
        End If

        Dim listBox As ItemsControl = DirectCast(d, ItemsControl)

        ' ItemsSource is read only when AutoScroll changes, so a source that is null or not
        ' observable at that moment is never hooked.
        If (listBox.ItemsSource Is Nothing) Then
            Return
        End If

        If (Not TypeOf listBox.ItemsSource Is INotifyCollectionChanged) Then
            Return
        End If
        If (DirectCast(e.NewValue, Boolean) = True) Then
            ' The closure captures the control and passes it as sender, since the collection
            ' itself cannot locate containers.
            Dim handler As NotifyCollectionChangedEventHandler = Sub(s As Object, args As NotifyCollectionChangedEventArgs) ListBoxCollectionChanged(listBox, args)
            listBox.SetValue(AutoScrollHandlerProperty, handler)
            AddHandler CType(listBox.ItemsSource, INotifyCollectionChanged).CollectionChanged, handler
        Else
            Dim handler As NotifyCollectionChangedEventHandler = CType(listBox.GetValue(AutoScrollHandlerProperty), NotifyCollectionChangedEventHandler)
            If handler IsNot Nothing Then
                ' Removal targets the current ItemsSource, which must be the collection that was
                ' subscribed for the delegate to detach.
                RemoveHandler CType(listBox.ItemsSource, INotifyCollectionChanged).CollectionChanged, handler
                listBox.ClearValue(AutoScrollHandlerProperty)
            End If
        End If
    End Sub

    Private Shared Sub ListBoxCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)

        If (e.Action = NotifyCollectionChangedAction.Add) Then

            If (e.NewItems.Count > 0) Then

                ' Only the first added item is scrolled to; a batch add of three items brings the
                ' first of them into view.
                Dim item As Object = e.NewItems(0)

                Dim lbi As FrameworkElement = CType(CType(sender, ItemsControl).ItemContainerGenerator.ContainerFromItem(item), FrameworkElement)

                ' ContainerFromItem returns Nothing when no container exists for the item yet, and
                ' then no scrolling happens.
                If Not lbi Is Nothing Then

                    lbi.BringIntoView()

                End If
            End If
        End If
    End Sub
End Class
