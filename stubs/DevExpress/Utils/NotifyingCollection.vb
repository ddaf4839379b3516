' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the list the stand-in's collections
' (columns, bars, items, links, views, combo box items, editor buttons) are built on.
Namespace DevExpress.Utils
    ''' <summary>A list that adds several items at once and calls Changed after every addition, removal or replacement.</summary>
    Public Class NotifyingCollection(Of T)
        Inherits Collections.ObjectModel.Collection(Of T)

        Friend Changed As Action

        Public Sub AddRange(values As T())
            For Each value In values
                Add(value)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item) : Changed?.Invoke()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index) : Changed?.Invoke()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item) : Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems() : Changed?.Invoke()
        End Sub
    End Class
End Namespace
