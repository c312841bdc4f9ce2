' Computes the standard 32-bit FNV-1a hash over a string's UTF-16 characters, returning the offset
' basis unchanged for Nothing or empty input.
Imports CylaRia
Namespace Global.Aliasing
Friend NotInheritable Class Fnv1aHasher
    Friend Shared Function ComputeHash(h As String) As UInt32
        ' FNV-1a hash
        Dim i As Integer
        Dim FNV_PRIME As UInt32 = &H1000193UI
        Dim hash As UInt32 = &H811C9DC5UI

        If Not h Is Nothing Then
            For i = 0 To h.Length - 1
                hash = CUInt(((Convert.ToUInt32(h(i)) Xor hash) * CULng(FNV_PRIME)) And &HFFFFFFFFUL)
            Next
        End If
        ComputeHash = hash
    End Function
End Class
End Namespace
