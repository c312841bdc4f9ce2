' Stand-in for Traysoft AddTapi, the library over Windows TAPI (neither is to be had here).
' Only the members that 002_CylaRia calls. The telephony provider is this stand-in itself: its
' lines are those added with AddProviderLine, and TapiLine.Connect reports a connected call on
' a line as the provider would. Initialize refuses every serial number; only a test's own call
' to AcceptSerialNumberForTests switches it to accept.
Imports System.Collections.Generic

Namespace Traysoft.AddTapi

    ''' <summary>Both spellings of the two directions (two versions of the API) stand for the same values.</summary>
    Public Enum TapiCallDirection
        Inbound = 1
        Outbound = 2
        Incoming = 1
        Outgoing = 2
    End Enum

    Public Class TapiException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public NotInheritable Class TapiApp

        Private Shared acceptSerialNumber As Boolean = False
        Private Shared ReadOnly providerLines As New List(Of TapiLine)
        Private Shared openLines As List(Of TapiLine) = Nothing

        Public Shared Property SerialNumber As String = String.Empty

        Public Shared Event TapiError(sender As Object, e As TapiErrorEventArgs)
        Public Shared Event CallConnected(sender As Object, e As TapiEventArgs)

        ''' <summary>For tests only: makes Initialize accept the serial number (or refuse again).</summary>
        Public Shared Sub AcceptSerialNumberForTests(accept As Boolean)
            acceptSerialNumber = accept
        End Sub

        ''' <summary>Adds a line that the telephony provider offers from the next Initialize on.</summary>
        Public Shared Sub AddProviderLine(line As TapiLine)
            providerLines.Add(line)
        End Sub

        ''' <summary>The provider's lines once Initialize has succeeded; Nothing before and after Shutdown.</summary>
        Public Shared ReadOnly Property Lines As List(Of TapiLine)
            Get
                Return openLines
            End Get
        End Property

        Public Shared Sub Initialize(applicationName As String)
            If Not acceptSerialNumber Then
                Throw New TapiException("Serial number refused.")
            End If
            openLines = New List(Of TapiLine)(providerLines)
        End Sub

        Public Shared Sub Shutdown()
            If openLines Is Nothing Then Return
            For Each line As TapiLine In openLines
                line.Close()
            Next
            openLines = Nothing
        End Sub

        Friend Shared Sub OnCallConnected(line As TapiLine, tapiCall As TapiCall)
            RaiseEvent CallConnected(Nothing, New TapiEventArgs(line, tapiCall))
        End Sub

    End Class

    Public Class TapiAddress
        Public Property Address As String
        Public Sub New(address As String)
            Me.Address = address
        End Sub
    End Class

    Public Class TapiLine
        Public Property Name As String
        Public Property ProviderInfo As String = "stand-in provider"
        Public Property RingsToAnswer As Integer
        Public ReadOnly Property Addresses As New List(Of TapiAddress)
        Public ReadOnly Property IsOpen As Boolean
            Get
                Return opened
            End Get
        End Property
        Private opened As Boolean = False

        Public Sub New(name As String, ParamArray addresses As String())
            Me.Name = name
            For Each address As String In addresses
                Me.Addresses.Add(New TapiAddress(address))
            Next
        End Sub

        Public Sub Open(monitorOnly As Boolean, callbackData As Object)
            opened = True
        End Sub

        Public Sub Close()
            opened = False
        End Sub

        ''' <summary>The provider reports a connected call on this line; only an open line passes it on.</summary>
        Public Sub Connect(tapiCall As TapiCall)
            If opened Then TapiApp.OnCallConnected(Me, tapiCall)
        End Sub
    End Class

    Public Class TapiCall
        Public Property CallerID As String
        Public Property CallerIDName As String
        Public Property CalledID As String
        Public Property CalledIDName As String
        Public Property Direction As TapiCallDirection
    End Class

    Public Class TapiEventArgs
        Inherits EventArgs
        Public ReadOnly Property Line As TapiLine
        Public ReadOnly Property [Call] As TapiCall
        Public Sub New(line As TapiLine, tapiCall As TapiCall)
            Me.Line = line
            Me.Call = tapiCall
        End Sub
    End Class

    Public Class TapiErrorEventArgs
        Inherits EventArgs
        Public ReadOnly Property Line As TapiLine
        Public ReadOnly Property Message As String
        Public Sub New(line As TapiLine, message As String)
            Me.Line = line
            Me.Message = message
        End Sub
    End Class

End Namespace
