''' <summary>
''' Extends ConcurrentBag with AddRange, which adds each item of a sequence one at a time through
''' the inherited Add.
''' </summary>
Public Class ConcurrentBagCompleted(Of T)
    Inherits System.Collections.Concurrent.ConcurrentBag(Of T)

    Public Sub New()
    End Sub

    Public Sub New(ByVal collection As IEnumerable(Of T))
        MyBase.New(collection)
    End Sub

    Public Sub AddRange(ByVal collection As IEnumerable(Of T))
        For Each item As T In collection
            MyBase.Add(item)
        Next
    End Sub
End Class
