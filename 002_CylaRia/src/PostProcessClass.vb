Imports System.IO
Imports System.Threading
Imports App.Text

Public Class PostProcessClass

#Region "Properties"

#Region "Thread Control"
#Region "Thread Vars"
  Private PPThread As Thread = Nothing
#End Region

#Region "RequestStop"
  Private _RequestStop As Boolean = False
  Private Property RequestStop() As Boolean
    Get
      Return _RequestStop
    End Get
    Set(ByVal value As Boolean)
      _RequestStop = value
    End Set
  End Property
#End Region

#End Region

  Private _NewRecords As Boolean = False
  Public Property NewRecords() As Boolean
    Get
      Return _NewRecords
    End Get
    Set(ByVal value As Boolean)
      _NewRecords = value
    End Set
  End Property

#End Region

#Region "Public Methods"
#Region "Start"
  Public Sub Start()
    Try
      [Stop]()
      _RequestStop = False
      PPThread = New Thread(New ThreadStart(AddressOf Run))
      PPThread.Name = StringTable.LocalizedString2511()
      PPThread.Start()
      PPThread.Priority = System.Threading.ThreadPriority.Normal
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.LocalizedString2512() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
      Throw
    End Try
  End Sub
#End Region

#Region "Stop"
  Public Sub [Stop]()
    Try
      If PPThread Is Nothing Then
        Return
      End If
      Main.hPostProcessLog.LogDebug(StringTable.LocalizedString2513())
      _RequestStop = True
      Try
        While PPThread.ThreadState <> System.Threading.ThreadState.Stopped
          Thread.Sleep(10)
        End While
      Catch ex As Exception
      End Try
      PPThread = Nothing
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.LocalizedString2514() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
    End Try
  End Sub
#End Region
#End Region

#Region "Private Methods"
#Region "Run"
  Public Sub Run()
    Dim iMaxThreads As Integer = 0
    Try
      Main.hPostProcessLog.LogDebug(StringTable.LocalizedString2515())

      iMaxThreads = Environment.ProcessorCount

      Dim sCPUSpeed As String = String.Empty
      Try
        Dim decCPUSpeed As Decimal = UtilitiesModule.GetCPUSpeedGhz
        sCPUSpeed = decCPUSpeed.ToString(StringTable.LocalizedString2516()) & StringTable.LocalizedString2517()
      Catch ex As Exception
        sCPUSpeed = String.Empty
      End Try

      If iMaxThreads = 1 Then
        If sCPUSpeed.Length = 0 Then

          Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMaxThreads.ToString & StringTable.LocalizedString2519())
        Else
          Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMaxThreads.ToString & StringTable.LocalizedString2520() & sCPUSpeed & StringTable.CachedString59())
        End If
      Else
        If sCPUSpeed.Length = 0 Then
          Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMaxThreads.ToString & StringTable.LocalizedString2521())
        Else
          Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMaxThreads.ToString & StringTable.LocalizedString2522() & sCPUSpeed & StringTable.CachedString59())
        End If
      End If

      Dim iMemoryInMB As Integer = CInt(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024)
      Dim iMemoryInGB As Integer = CInt(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024 / 1024)
      If iMemoryInGB < 1 Then
        Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMemoryInMB.ToString(StringTable.GetString1255()) & StringTable.LocalizedString2523())
      Else
        Main.hLog.LogNormal(StringTable.LocalizedString2518() & iMemoryInGB.ToString(StringTable.GetString1255()) & StringTable.LocalizedString2524())
      End If
      While RequestStop = False
        Dim sFileList() As String = Nothing
        Try
          _NewRecords = False
          sFileList = PostProcessUtilitiesModule.GetOldestFilenames(Main.gApplicationPath & StringTable.LocalizedString2525(), StringTable.CachedString67(), iMaxThreads * 10)
          If Not sFileList Is Nothing Then
            If sFileList.Length > 0 Then
              sFileList = (From sFilename In sFileList Where Not UtilitiesModule.FileInUse(sFilename) Select sFilename).ToArray

              If Not sFileList Is Nothing Then
                If sFileList.Length > 0 Then
                  Dim po As New ParallelOptions
                  po.MaxDegreeOfParallelism = iMaxThreads
                  Parallel.ForEach(sFileList, po, Sub(sFilename As String)
                                                    ProcessFile(sFilename)
                                                  End Sub)
                End If
              End If
            End If
          End If
        Catch ex As Exception
          Main.hPostProcessLog.LogNormal(StringTable.LocalizedString2526() & Main.gApplicationPath & StringTable.LocalizedString2527() & ex.Message & StringTable.CachedString59() & ex.StackTrace & StringTable.CachedString59())
        End Try
        If sFileList Is Nothing OrElse sFileList.Length = 0 Then
          For iCtr As Integer = 1 To 600
            If RequestStop OrElse _NewRecords = True Then
              Exit For
            End If
            Thread.Sleep(100)
          Next
        Else
          If Not Main.oUploadMonitor Is Nothing Then
            Main.oUploadMonitor.NewRecords = True
          End If
        End If
      End While
      Return
    Catch exAbort As ThreadAbortException
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.LocalizedString2528() & ex.Message & StringTable.CachedString59() & ex.StackTrace & StringTable.CachedString59())
      Return
    Finally
      Main.hPostProcessLog.LogDebug(StringTable.LocalizedString2529())
    End Try
  End Sub

  Private Sub ProcessFile(ByVal sFullFilename As String)
    Dim oCRDocument As New CallRecordDocumentClass
    Try
      Thread.CurrentThread.Priority = ThreadPriority.Normal
      Try
        oCRDocument.Load(sFullFilename)
      Catch exLoad As Exception
        Main.hUploadLog.LogNormal(StringTable.LocalizedString2530() & sFullFilename & StringTable.LocalizedString2531() & Main.gApplicationPath & StringTable.LocalizedString2532() & exLoad.Message & StringTable.CachedString59())
        'The file at the least has issues. Let's make sure it is NOT picked up again
        If Directory.Exists(Main.gApplicationPath & StringTable.GetString2533()) = False Then
          Directory.CreateDirectory(Main.gApplicationPath & StringTable.GetString2533())
        End If
        If File.Exists(sFullFilename) Then
          Dim sDestination As String = Main.gApplicationPath & StringTable.GetString2534() & Path.GetFileName(sFullFilename)
          Try
            File.Move(sFullFilename, sDestination)
            Main.hUploadLog.LogNormal(StringTable.LocalizedString2530() & sFullFilename & StringTable.GetString2535() & sDestination & StringTable.GetString2536())
          Catch exMove As Exception
            Main.hUploadLog.LogNormal(StringTable.GetString2537() & sFullFilename & StringTable.CachedString124() & sDestination & StringTable.GetString1345() & exMove.Message & StringTable.GetString2538())
            Try
              File.Delete(sFullFilename)
            Catch exDelete As Exception
              Main.hUploadLog.LogNormal(StringTable.GetString2539() & sFullFilename & StringTable.GetString1345() & exDelete.Message & StringTable.CachedString59())
            End Try
          End Try
        End If

        For Each sUnloadedFile As String In Directory.GetFiles(Path.GetDirectoryName(sFullFilename), Path.GetFileNameWithoutExtension(sFullFilename) & StringTable.GetString2540())
          If File.Exists(sUnloadedFile) Then
            Dim sDestination As String = Main.gApplicationPath & StringTable.GetString2534() & Path.GetFileName(sUnloadedFile)
            Try
              File.Move(sUnloadedFile, sDestination)
              Main.hUploadLog.LogNormal(StringTable.LocalizedString2530() & sFullFilename & StringTable.GetString2541() & sUnloadedFile & StringTable.CachedString124() & sDestination & StringTable.GetString2536())
            Catch exMove As Exception
              Main.hUploadLog.LogNormal(StringTable.GetString2542() & sUnloadedFile & StringTable.CachedString124() & sDestination & StringTable.GetString1345() & exMove.Message & StringTable.GetString2538())
              Try
                File.Delete(sUnloadedFile)
              Catch exDelete As Exception
                Main.hUploadLog.LogNormal(StringTable.GetString2543() & sUnloadedFile & StringTable.GetString1345() & exDelete.Message & StringTable.CachedString59())
              End Try
            End Try
          End If
        Next

        Return
      End Try
      Try
        oCRDocument.ProcessAudioAndMoveToOutgoing()
      Catch ex As Exception
        Main.hPostProcessLog.LogNormal(StringTable.GetString2544() & ex.Message & StringTable.CachedString59())
      End Try
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.GetString2545() & ex.Message & StringTable.CachedString59())
    End Try
  End Sub
#End Region
#End Region

End Class
