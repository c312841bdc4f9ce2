' Stand-in for StreamCoders.Signals.DTMFDetector (not served), with the members ExternalAudioUtils
' calls. Detect takes a block of 16-bit little-endian mono PCM and answers the DTMF digit that
' starts in it (Goertzel power at the eight DTMF frequencies), or an empty string; a tone that
' lasts over several blocks is answered once, in its first block.
Namespace StreamCoders.Signals

    Public Class DTMFDetector
        Implements IDisposable

        Private Shared ReadOnly RowFrequencies As Double() = {697, 770, 852, 941}
        Private Shared ReadOnly ColumnFrequencies As Double() = {1209, 1336, 1477, 1633}
        Private Shared ReadOnly Keys As String() = {"123A", "456B", "789C", "*0#D"}
        Private previousDigit As String = String.Empty

        Public Property SampleFrequency As Integer = 8000

        Public Function Init() As Boolean
            previousDigit = String.Empty
            Return SampleFrequency > 0
        End Function

        Public Function Detect(ByVal pcm As Byte()) As String
            Dim n As Integer = pcm.Length \ 2
            Dim samples(n - 1) As Double
            Dim energy As Double = 0
            For i As Integer = 0 To n - 1
                samples(i) = BitConverter.ToInt16(pcm, 2 * i)
                energy += samples(i) * samples(i)
            Next
            Dim digit As String = String.Empty
            Dim row As Integer = Strongest(samples, RowFrequencies)
            Dim column As Integer = Strongest(samples, ColumnFrequencies)
            ' A pure two-tone signal puts all of its energy in the two bins: Goertzel power is then
            ' n/2 times the energy. Speech and noise spread theirs and fall under the threshold.
            If energy > n * 100.0 AndAlso Goertzel(samples, RowFrequencies(row)) + Goertzel(samples, ColumnFrequencies(column)) > 0.6 * energy * n / 2 Then
                digit = Keys(row).Substring(column, 1)
            End If
            Dim answer As String = If(digit <> previousDigit, digit, String.Empty)
            previousDigit = digit
            Return answer
        End Function

        Private Function Strongest(ByVal samples As Double(), ByVal frequencies As Double()) As Integer
            Dim best As Integer = 0
            For i As Integer = 1 To frequencies.Length - 1
                If Goertzel(samples, frequencies(i)) > Goertzel(samples, frequencies(best)) Then best = i
            Next
            Return best
        End Function

        Private Function Goertzel(ByVal samples As Double(), ByVal frequency As Double) As Double
            Dim coefficient As Double = 2 * Math.Cos(2 * Math.PI * frequency / SampleFrequency)
            Dim s1 As Double = 0, s2 As Double = 0
            For Each x As Double In samples
                Dim s0 As Double = x + coefficient * s1 - s2
                s2 = s1 : s1 = s0
            Next
            Return s1 * s1 + s2 * s2 - coefficient * s1 * s2
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
