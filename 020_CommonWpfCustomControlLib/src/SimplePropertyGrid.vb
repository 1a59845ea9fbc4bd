Imports System.ComponentModel
Imports System.Windows.Data

Namespace SimplePropertyGrid
    ''' <summary>Shows the browsable properties of SelectedObject, grouped by their CategoryAttribute, as editable rows.</summary>
    Public Class SimplePropertyGrid
        Inherits UserControl

        ''' <summary>
        ''' WPF calls the change callback only when the value actually changes, so setting the same
        ''' object again does not rebuild the rows. Setting Nothing rebuilds to an empty panel.
        ''' </summary>
        Public Shared ReadOnly SelectedObjectProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(SelectedObject), GetType(Object), GetType(SimplePropertyGrid),
                                        New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, SimplePropertyGrid).Rebuild()))

        Public Property SelectedObject As Object
            Get
                Return GetValue(SelectedObjectProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedObjectProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Throws away the previous visual tree and builds a new one, so old bindings go with it.
        ''' Each binding's Source is the object selected at the time of the rebuild.
        ''' </summary>
        Private Sub Rebuild()
            Dim panel As New StackPanel
            If SelectedObject IsNot Nothing Then
                Dim props = TypeDescriptor.GetProperties(SelectedObject).Cast(Of PropertyDescriptor)().Where(Function(p) p.IsBrowsable)
                ' Properties without a CategoryAttribute fall under the descriptor's default
                ' category. Groups appear in the order of their category name.
                For Each category In props.GroupBy(Function(p) p.Category).OrderBy(Function(g) g.Key)
                    Dim rows As New Grid
                    ' The label column sizes to the widest name, and the value column takes the
                    ' remaining width.
                    rows.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
                    rows.ColumnDefinitions.Add(New ColumnDefinition)
                    For Each p In category.OrderBy(Function(x) x.DisplayName)
                        rows.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
                        Dim label As New TextBlock With {.Text = p.DisplayName, .ToolTip = p.Description, .Margin = New Thickness(2, 2, 8, 2)}
                        Dim value As New TextBox With {.IsReadOnly = p.IsReadOnly, .Margin = New Thickness(2)}
                        ' A read-only property gets a one-way binding, since a two-way binding
                        ' could not write it back. Edits to writable properties go back through
                        ' the binding's text conversion.
                        value.SetBinding(TextBox.TextProperty, New Binding(p.Name) With {.Source = SelectedObject, .Mode = If(p.IsReadOnly, BindingMode.OneWay, BindingMode.TwoWay)})
                        ' The index is that of the row just added; for example, the third property
                        ' in a category lands in row 2.
                        Grid.SetRow(label, rows.RowDefinitions.Count - 1)
                        Grid.SetRow(value, rows.RowDefinitions.Count - 1)
                        Grid.SetColumn(value, 1)
                        rows.Children.Add(label)
                        rows.Children.Add(value)
                    Next
                    panel.Children.Add(New Expander With {.Header = category.Key, .IsExpanded = True, .Content = rows})
                Next
            End If
            ' Content is replaced even when nothing is selected.
            Content = New ScrollViewer With {.Content = panel, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
        End Sub
    End Class
End Namespace
