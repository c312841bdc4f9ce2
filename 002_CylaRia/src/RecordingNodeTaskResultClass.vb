Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json.Linq

''' <summary>
''' The result of one task that the server gave this recording node: the task's ID and the files it
''' produced (name, local file), kept as "request result ID.xml" in the request results folder until
''' ServerRequestUploadMonitorClass has uploaded the files.
''' </summary>
Public Class RecordingNodeTaskResultClass

    Public Property ID As Long = 0
    Public Property Attachments As New List(Of KeyValuePair(Of String, String))

    Public Shared ReadOnly Property ResultsFolder As String
        Get
            Return Main.gApplicationPath & "Requests\Request Results\"
        End Get
    End Property

    Public Sub Read(ByVal sFilename As String)
        Dim oDocument As New XmlDocument()
        oDocument.Load(sFilename)
        Dim oRoot As XmlElement = oDocument.DocumentElement
        If oRoot Is Nothing OrElse oRoot.Name <> "taskresult" Then Throw New Exception("'" & sFilename & "' is not a task result")
        ID = Long.Parse(oRoot.GetAttribute("id"))
        Attachments.Clear()
        For Each oAttachment As XmlElement In oRoot.SelectNodes("attachment")
            Attachments.Add(New KeyValuePair(Of String, String)(oAttachment.GetAttribute("name"), oAttachment.GetAttribute("file")))
        Next
    End Sub

    Public Sub Write(ByVal sFilename As String)
        Dim oDocument As New XmlDocument()
        Dim oRoot As XmlElement = oDocument.AppendChild(oDocument.CreateElement("taskresult"))
        oRoot.SetAttribute("id", ID.ToString())
        For Each oAttachment As KeyValuePair(Of String, String) In Attachments
            Dim oElement As XmlElement = oRoot.AppendChild(oDocument.CreateElement("attachment"))
            oElement.SetAttribute("name", oAttachment.Key)
            oElement.SetAttribute("file", oAttachment.Value)
        Next
        oDocument.Save(sFilename)
    End Sub

    Public Sub DeleteAttachments()
        For Each oAttachment As KeyValuePair(Of String, String) In Attachments
            If File.Exists(oAttachment.Value) Then File.Delete(oAttachment.Value)
        Next
    End Sub

    ''' <summary>
    ''' The request-process monitor's work: runs each task that PelvoLioConnection.RecordingNodeTasksRetrieve
    ''' left in the requests folder and writes its result for upload. Task "logs" attaches a copy of
    ''' each file in the service's log folder; a task of another type gives a result without files.
    ''' </summary>
    Public Shared Sub ProcessPendingRequests()
        Dim sRequestsFolder As String = Main.gApplicationPath & App.Text.StringTable.LazyString1525()
        If Not Directory.Exists(sRequestsFolder) Then Exit Sub
        Directory.CreateDirectory(ResultsFolder)
        For Each sRequestFile As String In Directory.GetFiles(sRequestsFolder, "request *.json")
            Dim oTask As JObject = JObject.Parse(File.ReadAllText(sRequestFile))
            Dim oResult As New RecordingNodeTaskResultClass With {.ID = oTask.Value(Of Long)("id")}
            If oTask.Value(Of String)("type") = "logs" Then
                Dim sLogFolder As String = Aliasing.SettingsAccess.Settings.LoggingPath
                If sLogFolder.Length = 0 Then sLogFolder = Main.gApplicationPath & "\logs\PelvoLio3\"
                For Each sLogFile As String In Directory.GetFiles(sLogFolder)
                    Dim sCopy As String = ResultsFolder & oResult.ID.ToString() & " " & Path.GetFileName(sLogFile)
                    File.Copy(sLogFile, sCopy, True)
                    oResult.Attachments.Add(New KeyValuePair(Of String, String)(Path.GetFileName(sLogFile), sCopy))
                Next
            End If
            oResult.Write(ResultsFolder & "request result " & oResult.ID.ToString() & ".xml")
            File.Delete(sRequestFile)
            Main.hRequestLog.LogNormal("Ran task " & oTask.ToString(Newtonsoft.Json.Formatting.None) & ", " & oResult.Attachments.Count.ToString() & " file(s) to upload.")
        Next
    End Sub

End Class
