' Provides an attached SelectedItem property that keeps a TreeView's selection and a bound value
' in step both ways. When the property changes, SelectedItemChanged finds or creates the
' TreeView's behavior in the shared dictionary and asks it to select the matching item. The
' behavior listens to the tree's own SelectedItemChanged event and writes the new selection back
' into the attached property. It unhooks and leaves the dictionary on Unloaded and registers again
' on Loaded.
Imports System.Windows.Controls
Imports System.Windows
Imports System.ComponentModel

Namespace ViewModel_TreeView


Public Class TreeViewHelper
    ''' <summary>
    ''' One instance per TreeView carries user selections into the attached property and applies
    ''' attached-property values back to the tree.
    ''' </summary>
    Private Class TreeViewSelectedItemBehavior

        Dim view As TreeView
        Sub New(ByVal view As TreeView)
            Me.view = view

            AddHandler view.SelectedItemChanged, AddressOf Test
            AddHandler view.Unloaded, AddressOf OnViewUnloaded
        End Sub

        ''' <summary>
        ''' Unhooks both handlers and drops the dictionary entry so the shared table does not hold
        ''' an unloaded view, then waits for Loaded to attach again.
        ''' </summary>
        Private Sub OnViewUnloaded(sender As Object, e As RoutedEventArgs)
            RemoveHandler view.SelectedItemChanged, AddressOf Test
            RemoveHandler view.Unloaded, AddressOf OnViewUnloaded
            ' Removes the entry only while it still points to this instance, so a newer behavior
            ' registered for the same view is left in place.
            If behaviors.ContainsKey(view) AndAlso behaviors(view) Is Me Then behaviors.Remove(view)
            AddHandler view.Loaded, AddressOf OnViewLoaded
        End Sub

        Private Sub OnViewLoaded(sender As Object, e As RoutedEventArgs)
            RemoveHandler view.Loaded, AddressOf OnViewLoaded
            ' Reattaches only if no behavior was registered while the view was unloaded; otherwise
            ' the newer one serves the view and this instance stays detached.
            If Not behaviors.ContainsKey(view) Then
                behaviors.Add(view, Me)
                AddHandler view.SelectedItemChanged, AddressOf Test
                AddHandler view.Unloaded, AddressOf OnViewUnloaded
            End If
        End Sub

        ''' <summary>
        ''' Writes the tree's new selection into the attached property; the property callback then
        ''' finds that item already selected, so setting IsSelected again changes nothing and the
        ''' round trip ends.
        ''' </summary>
        Private Sub Test(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))

            SetSelectedItem(view, e.NewValue)
        End Sub

        ''' <summary>
        ''' Looks up the container in the TreeView's own generator, which holds top-level item
        ''' containers; if none is found, for example for Nothing, the call does nothing.
        ''' </summary>
        Friend Sub ChangeSelectedItem(p1 As Object)
            Dim item As TreeViewItem = CType(view.ItemContainerGenerator.ContainerFromItem(p1), TreeViewItem)
            If item IsNot Nothing Then item.IsSelected = True
        End Sub
    End Class

    ''' <summary>
    ''' Each TreeView gets one behavior, made on its first value change. Entries are removed when the TreeView unloads and restored when it loads again.
    ''' </summary>
    Private Shared behaviors As Dictionary(Of DependencyObject, TreeViewSelectedItemBehavior) = New Dictionary(Of DependencyObject, TreeViewSelectedItemBehavior)()

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.RegisterAttached("SelectedItem", GetType(Object), GetType(TreeViewHelper), New UIPropertyMetadata(Nothing, AddressOf SelectedItemChanged))

    Public Shared Function GetSelectedItem(obj As DependencyObject) As Object
        Return obj.GetValue(SelectedItemProperty)
    End Function

    Public Shared Sub SetSelectedItem(obj As DependencyObject, value As Object)
        obj.SetValue(SelectedItemProperty, value)
    End Sub

    Private Shared Sub SelectedItemChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)


        If TypeOf obj Is TreeView Then
            ' Behaviors are created lazily here, so a tree's selections are written back only
            ' after its attached property has changed at least once.
            If Not behaviors.ContainsKey(obj) Then
                behaviors.Add(obj, New TreeViewSelectedItemBehavior(TryCast(obj, TreeView)))
            End If

            behaviors(obj).ChangeSelectedItem(e.NewValue)
        End If
    End Sub


End Class
End Namespace
