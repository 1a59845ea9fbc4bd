Imports System.Collections.Specialized

''' <summary>
''' Dictionary that tells bound views when entries are added, replaced, removed or cleared.
''' </summary>
Public Class ObservableDictionary(Of TKey, TValue)
    Inherits Dictionary(Of TKey, TValue)
    Implements INotifyCollectionChanged

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    Default Public Shadows Property Item(key As TKey) As TValue
        Get
            Return MyBase.Item(key)
        End Get
        Set(value As TValue)
            MyBase.Item(key) = value
            RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        End Set
    End Property

    Public Shadows Sub Add(key As TKey, value As TValue)
        MyBase.Add(key, value)
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Public Shadows Function Remove(key As TKey) As Boolean
        Dim removed = MyBase.Remove(key)
        If removed Then RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        Return removed
    End Function

    Public Shadows Sub Clear()
        MyBase.Clear()
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub
End Class
