Imports System.IO
Imports System.Text
Imports App.Text

Public NotInheritable Class WavHeaderClass

#Region "Properties"
#Region "Header Data"
  Private _HeaderBytes() As Byte = Nothing
#End Region

#Region "Format"
  Private _Format As Int16 = 0
  Public Property Format() As Int16
    Get
      Return _Format
    End Get
    Set(ByVal value As Int16)
      _Format = value
    End Set
  End Property
#End Region

#Region "Channels"
  Private _Channels As Int16 = 0
  Public Property Channels() As Int16
    Get
      Return _Channels
    End Get
    Set(ByVal value As Int16)
      _Channels = value
    End Set
  End Property
#End Region

#Region "SampleRate"
  Private _SampleRate As Int32 = 0
  Public Property SampleRate() As Int32
    Get
      Return _SampleRate
    End Get
    Set(ByVal value As Int32)
      _SampleRate = value
    End Set
  End Property
#End Region

#Region "ByteRate"
  Private _ByteRate As Int32 = 0
  Public Property ByteRate() As Int32
    Get
      Return _ByteRate
    End Get
    Set(ByVal value As Int32)
      _ByteRate = value
    End Set
  End Property
#End Region

#Region "BlockAlign"
  Private _BlockAlign As Int16 = 0
  Public Property BlockAlign() As Int16
    Get
      Return _BlockAlign
    End Get
    Set(ByVal value As Int16)
      _BlockAlign = value
    End Set
  End Property
#End Region

#Region "BitsPerSample"
  Private _BitsPerSample As Int16 = 0
  Public Property BitsPerSample() As Int16
    Get
      Return _BitsPerSample
    End Get
    Set(ByVal value As Int16)
      _BitsPerSample = value
    End Set
  End Property
#End Region

#Region "DataSize"
  Private _DataSize As Int32 = 0
  Public Property DataSize() As Int32
    Get
      Return _DataSize
    End Get
    Set(ByVal value As Int32)
      _DataSize = value
    End Set
  End Property
#End Region


#Region "Data"
  Private _Data() As Byte = Nothing
  Public Property Data() As Byte()
    Get
      Return _Data
    End Get
    Set(ByVal value() As Byte)
      _Data = value
    End Set
  End Property
#End Region
#End Region
#Region "Methods"
#Region "Read"
  Public Function Read(ByVal sFilename As String) As Integer
    Dim fs As IO.FileStream = Nothing
    Try
      If sFilename.Length = 0 Then
        Throw New Exception(StringTable.GetString2553())
      End If
      If File.Exists(sFilename) = False Then
        Throw New Exception(StringTable.GetString2554())
      End If

      Dim fi As New IO.FileInfo(sFilename)
      fs = fi.OpenRead

      If fs.Length < 44 Then
        Throw New Exception(StringTable.GetString2555())
      End If
      Dim headerBytes(43) As [Byte]
      fs.Read(headerBytes, 0, 44)
      _HeaderBytes = headerBytes
      Format = BitConverter.ToInt16(headerBytes, 20)
      Channels = BitConverter.ToInt16(headerBytes, 22)
      SampleRate = BitConverter.ToInt32(headerBytes, 24)
      ByteRate = BitConverter.ToInt32(headerBytes, 28)
      BlockAlign = BitConverter.ToInt16(headerBytes, 32)
      BitsPerSample = BitConverter.ToInt16(headerBytes, 34)
      DataSize = BitConverter.ToInt32(headerBytes, 40)
      Return 44
    Catch ex As Exception
      Throw
    Finally
      If Not fs Is Nothing Then
        Try
          fs.Close()
          fs = Nothing
        Catch
        End Try
      End If
    End Try
  End Function
#End Region

#Region "ToString"
  Public Overloads Function ToString() As String
    Dim sb As String = String.Empty
    Dim utf8 As New UTF8Encoding
    sb &= StringTable.GetString2556() & utf8.GetString(_HeaderBytes, 0, 4) & StringTable.CachedString96()
    sb &= StringTable.GetString2557() & BitConverter.ToInt32(_HeaderBytes, 4) & StringTable.CachedString96()
    sb &= StringTable.GetString2558() & utf8.GetString(_HeaderBytes, 8, 4) & StringTable.CachedString96()
    sb &= StringTable.GetString2559() & utf8.GetString(_HeaderBytes, 12, 4) & StringTable.CachedString96()
    sb &= StringTable.GetString2560() & BitConverter.ToInt32(_HeaderBytes, 16) & StringTable.CachedString96()
    sb &= StringTable.GetString2561() & Format & StringTable.CachedString96()
    sb &= StringTable.GetString2562() & Channels & StringTable.CachedString96()
    sb &= StringTable.GetString2563() & SampleRate & StringTable.CachedString96()
    sb &= StringTable.GetString2564() & ByteRate & StringTable.CachedString96()
    sb &= StringTable.GetString2565() & BlockAlign & StringTable.CachedString96()
    sb &= StringTable.GetString2566() & BitsPerSample & StringTable.CachedString96()
    sb &= StringTable.GetString2567() & utf8.GetString(_HeaderBytes, 36, 4) & StringTable.CachedString96()
    sb &= StringTable.GetString2568() & DataSize & StringTable.CachedString96()

    Return sb
  End Function
#End Region

#Region "ToHeaderBytes"
  Public Function ToHeaderBytes() As Byte()
    Dim ms As New MemoryStream
    Dim utf8 As New UTF8Encoding
    'Write the first 4 bytes
    Dim startingBytes As [Byte]() = utf8.GetBytes(StringTable.GetString2569())
    ms.Write(startingBytes, 0, startingBytes.Length)
    'Write the uint for the file size
    Dim fileSize As [Byte]() = BitConverter.GetBytes(CUInt(36 + DataSize))
    ms.Write(fileSize, 0, fileSize.Length)
    'Write the file type
    Dim theFileType As [Byte]() = utf8.GetBytes(StringTable.GetString2570())
    ms.Write(theFileType, 0, theFileType.Length)
    'Write the format chunk
    Dim formatChunkSize As [Byte]() = BitConverter.GetBytes(CUInt(16))
    ms.Write(formatChunkSize, 0, formatChunkSize.Length)
    Dim audioFormat As [Byte]() = BitConverter.GetBytes(CUShort(Format))
    ms.Write(audioFormat, 0, audioFormat.Length)
    Dim numChannels As [Byte]() = BitConverter.GetBytes(CUShort(Channels))
    ms.Write(numChannels, 0, numChannels.Length)
    Dim sampleRateBytes As [Byte]() = BitConverter.GetBytes(CUInt(Me.SampleRate))
    ms.Write(sampleRateBytes, 0, sampleRateBytes.Length)
    Dim byteRateBytes As [Byte]() = BitConverter.GetBytes(CUInt(Me.SampleRate * Me.Channels * (Me.BitsPerSample / 8)))
    ms.Write(byteRateBytes, 0, byteRateBytes.Length)
    Dim blockAlignBytes As [Byte]() = BitConverter.GetBytes(CUShort(Me.Channels * (Me.BitsPerSample / 8)))
    ms.Write(blockAlignBytes, 0, blockAlignBytes.Length)
    Dim bitsPerSampleBytes As [Byte]() = BitConverter.GetBytes(CUShort(Me.BitsPerSample))
    ms.Write(bitsPerSampleBytes, 0, bitsPerSampleBytes.Length)
    'Write the data chunk header
    Dim dataString As [Byte]() = utf8.GetBytes(StringTable.GetString2571())
    ms.Write(dataString, 0, dataString.Length)
    Dim dataSectionSize As [Byte]() = BitConverter.GetBytes(CUInt(DataSize))
    ms.Write(dataSectionSize, 0, dataSectionSize.Length)

    Return ms.ToArray

  End Function
#End Region

#End Region

End Class
