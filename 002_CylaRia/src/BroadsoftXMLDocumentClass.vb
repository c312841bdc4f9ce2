Imports App.Text

''' <summary>
''' Wraps one recording request; LoadXML must succeed before any lookup is called, because oDocument
''' stays Nothing until then.
''' </summary>
Public Class BroadsoftXMLDocumentClass

    Private Property oDocument As System.Xml.XmlDocument = Nothing


    Private Property sXML As String = String.Empty

    Public ReadOnly Property XML As String
        Get
            Return sXML
        End Get
    End Property

    Public Sub LoadXML(ByVal sXMLBody As String)
        Try
            ' An empty or Nothing body is rejected here, before a new document is created.
            If sXMLBody Is Nothing OrElse sXMLBody.Length = 0 Then Throw New ArgumentException(StringTable.CachedString360(), StringTable.CachedString361())
            ' If the parse below fails, oDocument is left as a new empty document while XML still
            ' returns the previous body.
            oDocument = New System.Xml.XmlDocument
            Try
                Using r As New System.Xml.XmlTextReader(New System.IO.StringReader(sXMLBody))
                    'remove any name spaces as we don't really care about then
                    r.Namespaces = False
                    ' With namespaces off, the lookup paths must name elements exactly as written
                    ' in the body, prefix included.
                    oDocument.Load(r)
                End Using
            Catch ex As Exception
                Throw New Exception(StringTable.CachedString362() & ex.Message)
            End Try
            'If we get here, then the load worked
            'Note the current XML for reference
            sXML = sXMLBody
        Catch ex2 As Exception
            hLog.LogNormal(StringTable.LazyString1544() & ex2.Message & StringTable.CachedString59())
            ' The failure is logged here and then passed on to the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the phone number lookups, a missing recording type throws rather than returning
    ''' Nothing.
    ''' </summary>
    Public Function recordingType() As String
        'Note the document and the namespace has to match
        Dim xnTarget As System.Xml.XmlNode = oDocument.SelectSingleNode(StringTable.LazyString1545())
        If xnTarget Is Nothing Then
            hLog.LogNormal(StringTable.LazyString1546() & XML & StringTable.CachedString595())
            Throw New Exception(StringTable.LazyString1547())
        End If
        Return xnTarget.InnerText
    End Function

    Public Function CallerPhoneNumber() As String
        'Note the document and the namespace has to match
        Dim xnTarget As System.Xml.XmlNode = oDocument.SelectSingleNode(StringTable.LazyString1548())
        ' The second path is only tried when the first finds nothing.
        If xnTarget Is Nothing Then xnTarget = oDocument.SelectSingleNode(StringTable.LazyString1549())
        If xnTarget Is Nothing Then
            ' Nothing means neither node exists; an empty string from FindPhoneNumber means a node
            ' exists but holds no usable number.
            Return Nothing
        End If
        'Searching for a 'Name' and a phone number
        Return FindPhoneNumber(xnTarget.InnerText)
    End Function

    Public Function DestinationPhoneNumber() As String
        'Note the document and the namespace has to match
        Dim xnTarget As System.Xml.XmlNode = oDocument.SelectSingleNode(StringTable.LazyString1550())
        If xnTarget Is Nothing Then xnTarget = oDocument.SelectSingleNode(StringTable.LazyString1551())
        If xnTarget Is Nothing Then
            Return Nothing
        End If
        'Searching for a 'Name' and a phone number
        Return FindPhoneNumber(xnTarget.InnerText)
    End Function

    Public Function RedirectedToPartyPhoneNumber() As String
        'Note the document and the namespace has to match
        Dim xnTarget As System.Xml.XmlNode = oDocument.SelectSingleNode(StringTable.LazyString1552())
        If xnTarget Is Nothing Then xnTarget = oDocument.SelectSingleNode(StringTable.LazyString1553())
        If xnTarget Is Nothing Then
            Return Nothing
        End If
        'Searching for a 'Name' and a phone number
        Return FindPhoneNumber(xnTarget.InnerText)
    End Function


    ''' <summary>
    ''' Never returns Nothing and never throws: no marker, an error, or the one value matched
    ''' case-insensitively below all give String.Empty.
    ''' </summary>
    Private Shared Function FindPhoneNumber(ByVal sValue As String) As String
        Dim sPh As String = String.Empty
        Try
            If sValue Is Nothing Then Return String.Empty
            If sValue.Contains(StringTable.GetString1459()) = False Then Return String.Empty
            sPh = RecordingUtilitiesModule.FindString(sValue, StringTable.CachedString222(), StringTable.GetString1459())
            If String.Compare(sPh, StringTable.LazyString1554(), True) = 0 Then Return String.Empty
            Return sPh.Trim
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
