' Stand-in for the maker's BeltadorNeighborhood library, which can't be had.
Imports System.Collections.ObjectModel

Namespace BeltadorNeighborhood

    ''' <summary>An item a NotifiableCollection can find by its key (a GUID or a name).</summary>
    Friend Interface IKeyed
        ReadOnly Property Key As String
    End Interface

    ''' <summary>An item that tells when it changes, so the neighbourhood keeps it.</summary>
    Friend Interface IChanging
        Event Changed()
    End Interface

    Public Class CollectionChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class NotifiableCollection(Of T)
        Inherits Collection(Of T)

        Public Event CollectionChanged(sender As Object, e As CollectionChangedEventArgs)

        ''' <summary>The item whose key (GUID or name) matches, case-insensitively; Nothing when none does.</summary>
        Default Public Overloads ReadOnly Property Item(key As String) As T
            Get
                For Each it As T In Me
                    Dim k = TryCast(it, IKeyed)
                    If k IsNot Nothing AndAlso String.Equals(k.Key, key, StringComparison.OrdinalIgnoreCase) Then Return it
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>Calls the handler whenever an item is added, removed or replaced, or an item that tells its changes changes.</summary>
        Friend Sub OnAnyChange(handler As IChanging.ChangedEventHandler)
            Dim hook = Sub()
                           For Each changing In Me.OfType(Of IChanging)
                               RemoveHandler changing.Changed, handler
                               AddHandler changing.Changed, handler
                           Next
                       End Sub
            hook()
            AddHandler CollectionChanged, Sub()
                                              hook()
                                              handler.Invoke()
                                          End Sub
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent CollectionChanged(Me, New CollectionChangedEventArgs)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent CollectionChanged(Me, New CollectionChangedEventArgs)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent CollectionChanged(Me, New CollectionChangedEventArgs)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionChanged(Me, New CollectionChangedEventArgs)
        End Sub
    End Class

End Namespace
