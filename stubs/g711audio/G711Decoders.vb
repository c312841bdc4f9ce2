' Stand-in for the g711audio library that ExternalAudioUtils calls (not served): G.711 A-law and
' mu-law bytes to 16-bit little-endian linear PCM, handed on to NAudio's G.711 codecs.
Namespace g711audio

    Public Class ALawDecoder
        Public Shared Function Decode(ByVal data As Byte()) As Byte()
            Return G711.ToLinear(data, AddressOf NAudio.Codecs.ALawDecoder.ALawToLinearSample)
        End Function
    End Class

    Public Class MuLawDecoder
        Public Shared Function Decode(ByVal data As Byte()) As Byte()
            Return G711.ToLinear(data, AddressOf NAudio.Codecs.MuLawDecoder.MuLawToLinearSample)
        End Function
    End Class

    Friend Module G711
        ' Each byte through the codec's sample table, written as a 16-bit little-endian sample.
        Friend Function ToLinear(ByVal data As Byte(), ByVal toSample As Func(Of Byte, Short)) As Byte()
            Dim pcm(data.Length * 2 - 1) As Byte
            For i As Integer = 0 To data.Length - 1
                Dim sample As Short = toSample(data(i))
                pcm(2 * i) = CByte(sample And &HFF)
                pcm(2 * i + 1) = CByte((sample >> 8) And &HFF)
            Next
            Return pcm
        End Function
    End Module

End Namespace
