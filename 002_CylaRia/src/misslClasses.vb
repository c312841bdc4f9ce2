' Wraps two kinds of native handle from MiSslTunnelDllWrapper in disposable classes: a decryption
' context for SRTP packets and an SSL tunnel instance. Each class keeps its handle in one IntPtr
' field, where zero means none. The constructor fills the field, the methods that use the handle
' throw while it is zero, and Close releases it and zeroes it so later Close or Dispose calls do
' nothing. In MiSslTunnelClass, the constructor and the three action subs turn every native result
' other than MST_SUCCESS into an exception with a fixed message. QueryStatus,
' InstQueryCertificateStatus and InstRetrieveCertificate instead hand the native value back
' unchanged. CreateIniFile writes the configuration file that the tunnel constructor requires, so
' it has to run before the first construction.
Imports System
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices


''' <summary>
''' Owns one native decryption context made from a cipher type, key and salting key; Close or
''' Dispose frees the native side.
''' </summary>
Public Class MiSRTPClass
    Implements IDisposable
    Private m_disposed As Boolean = False

    ''' <summary>
    ''' The disposing flag is not consulted: a live handle is closed on either path, and any
    ''' exception from Close is discarded so that disposing does not throw.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_hMiSRTP = IntPtr.Zero Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If
        m_disposed = True
    End Sub

    ' Do not make this method Overridable (virtual) because a derived 
    ' class should not be able to override this method.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' A second call finds the handle already zero and skips Close.
        Dispose(True)
        ' This object will be cleaned up by the Dispose method.
        ' Therefore, you should call GC.SupressFinalize to
        ' take this object off the finalization queue 
        ' and prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Zero means no context. Close resets it to zero, and DecryptSRTPPacket refuses to run while
    ''' it is zero.
    ''' </summary>
    Private m_hMiSRTP As IntPtr = IntPtr.Zero
    Public Sub New(ByVal CipherType As MiSslTunnelDllWrapper.MiCipherEnum_t, ByVal sKey As String, ByVal sSessionSaltingKey As String)
        If Not m_hMiSRTP = IntPtr.Zero Then
            '' Closing the old one
            Me.Close()
        End If
        ' The native call returns the context handle. If it returns zero, the object is still
        ' constructed, and the failure surfaces only as an exception on the first
        ' DecryptSRTPPacket.
        m_hMiSRTP = MiSslTunnelDllWrapper._MiSRTP_InitDecryptCipherCtxB64(CipherType, sKey, sSessionSaltingKey)
    End Sub
    ''' <summary>
    ''' Frees the context at most once: the handle is zeroed after the free, so repeated Close
    ''' calls, and Dispose after Close, do nothing.
    ''' </summary>
    Public Sub Close()
        If Not m_hMiSRTP = IntPtr.Zero Then
            MiSslTunnelDllWrapper._MiSRTP_CTX_free(m_hMiSRTP)
            m_hMiSRTP = IntPtr.Zero
        End If
    End Sub
    ''' <summary>
    ''' Decrypts one packet through the stored context and returns a new array trimmed to the
    ''' clear-text length. Any non-zero native return becomes an exception, so callers only receive
    ''' a result from a successful decrypt.
    ''' </summary>
    Public Function DecryptSRTPPacket(ByVal oEncryptedPacket As Byte()) As Byte()
        ' A zero handle here means either the native init returned zero or Close has already run.
        If m_hMiSRTP = IntPtr.Zero Then
            Throw New System.Exception("MiSRTP called before class is initialized, call 'New' first.")
        End If
        ' VB array bounds are upper indexes, so this allocates Length + 1 bytes; for example, a
        ' 172-byte packet gets a 173-byte buffer.
        Dim oClearText As Byte() = New Byte(oEncryptedPacket.Length) {}
        ' Receives the clear-text length from the native call, and the trim below relies on that
        ' value.
        Dim iCleartextLen As UInt32 = 0
        Dim iRet As Integer
        iRet = MiSslTunnelDllWrapper._MiSRTP_DecryptRtpPacket(m_hMiSRTP, oEncryptedPacket, oClearText, iCleartextLen)

        ' Return code 0 is success, 1 means buffers too small, -1 means a failed transform, and
        ' anything else is unknown; only 0 produces a result.
        Select Case iRet
            Case 0
                '' Successfully decrypted the packet. Returning it.
                ReDim Preserve oClearText(CInt(iCleartextLen) - 1)
                DecryptSRTPPacket = oClearText
                Exit Select
            Case 1
                ' No retry with a larger buffer is attempted; the caller gets the exception.
                Throw New System.Exception("Buffers were too small for operation.")
            Case -1
                Throw New System.Exception("ERROR: Transform failed or returned invalid data. Perhaps packet is corrupt?")
            Case Else
                Throw New System.Exception("Unknown error while decrypting packet.")
        End Select
    End Function ' DecryptSRTPPacket
End Class
''' <summary>
''' Owns one native tunnel instance from creation, through certificate enrolment, to running
''' tunnels. The worker thread drives it by calling QueryStatus and then the Inst method that
''' matches the state.
''' </summary>
Public Class MiSslTunnelClass
    Implements IDisposable
    Private m_disposed As Boolean = False

    ''' <summary>
    ''' Follows the same pattern as MiSRTPClass: it closes a live handle whatever disposing is and
    ''' swallows any exception from Close.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_hMiSslTunnel = IntPtr.Zero Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If
        m_disposed = True
    End Sub

    ' Do not make this method Overridable (virtual) because a derived 
    ' class should not be able to override this method.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' This object will be cleaned up by the Dispose method.
        ' Therefore, you should call GC.SupressFinalize to
        ' take this object off the finalization queue 
        ' and prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Zero until the constructor's create call sets it, and zero again after Close; QueryStatus
    ''' and every Inst method throw while it is zero.
    ''' </summary>
    Private m_hMiSslTunnel As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Requires an existing config file, normally produced by CreateIniFile; a missing file throws
    ''' before any native code is called.
    ''' </summary>
    Public Sub New(ByVal pszConfigName As String, ByVal sPassword As String)
        If Not m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("Object already initialized. Call .Close() first.")
        End If
        If Not System.IO.File.Exists(pszConfigName) Then
            Throw New System.Exception("INI file '" + pszConfigName + "' did not exist. Cannot initialize MiSslTunnel.")
        End If
        ' The field itself is handed to the create call, and nothing else in the class gives it a
        ' nonzero value. Only MST_SUCCESS lets the constructor return normally, so a successfully
        ' constructed object always received MST_SUCCESS from the create call.
        Select Case MiSslTunnelDllWrapper._MiSslTunnelCreateInstance(m_hMiSslTunnel, pszConfigName, sPassword)
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_CONFIG
                Throw New System.Exception("Error, bad config passed to _MiSslTunnelInstInit")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_STATE
                Throw New System.Exception("Error, bad state found in MiTunnelInstance.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CA
                Throw New System.Exception("No certificate authority found in MiTunnelInstance")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SOCK_ERROR
                Throw New System.Exception("Error setting up IP sockets.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CONNECT
                Throw New System.Exception("No connection configured.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_RESPONSE
                Throw New System.Exception("Bad response to transaction.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_RESULT_ERROR
                Throw New System.Exception("Transaction error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_KEYGEN_ERROR
                Throw New System.Exception("Key generation error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_X509_ERROR
                Throw New System.Exception("Encryption error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_MISSL_INIT_ERROR
                Throw New System.Exception("MiSsl INIT Error")
            ' Pending, queued and rejected all throw here, unlike in the worker's use of
            ' InstQueryCertificateStatus, where pending and queued count as normal waiting.
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_PENDING
                Throw New System.Exception("Still waiting for supervisor approval of new certificate.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_QUEUED
                Throw New System.Exception("transaction is queued.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_REJECTED
                Throw New System.Exception("transaction rejected.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_UNKNOWN
                Throw New System.Exception("transaction status unknown.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CERT
                Throw New System.Exception("No Certifiate received")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_CERT_NO_MATCH
                Throw New System.Exception("Certificate mismatch.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_TUNNEL_FAIL
                Throw New System.Exception("Tunnel Failure.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_CA
                Throw New System.Exception("Duplicate certificate authority.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_TUNNEL
                Throw New System.Exception("Duplicate tunnel.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_PARAM
                Throw New System.Exception("Bad Paramter.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS
                '' Success
                Return
            ' Any value not listed above becomes a generic exception rather than passing through
            ' silently.
            Case Else
                Throw New System.Exception("Unknown Response.")
        End Select
    End Sub
    ''' <summary>
    ''' Releases the instance once and zeroes the handle. The worker calls this from its Finally,
    ''' and Dispose calls it too.
    ''' </summary>
    Public Sub Close()
        If Not m_hMiSslTunnel = IntPtr.Zero Then
            MiSslTunnelDllWrapper._MiSslTunnelReleaseInstance(m_hMiSslTunnel)
            m_hMiSslTunnel = IntPtr.Zero
        End If
    End Sub
    ''' <summary>
    ''' Returns the native status value unchanged, with no translation into exceptions; only a zero
    ''' handle throws.
    ''' </summary>
    Public Function QueryStatus() As MiSslTunnelDllWrapper.MiSslTunnelStatus_t
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Return MiSslTunnelDllWrapper._MiSslTunnelInstQueryStatus(m_hMiSslTunnel)
    End Function ' miSslTunnelQueryStatus
    ''' <summary>
    ''' Uses the same result-to-exception mapping as the constructor. The worker calls this in the
    ''' CERT_REQUEST_NOT_CREATED state and logs whatever it throws.
    ''' </summary>
    Public Sub InstGenerateCertRequest()
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Select Case MiSslTunnelDllWrapper._MiSslTunnelInstGenerateCertRequest(m_hMiSslTunnel)
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_CONFIG
                Throw New System.Exception("Error, bad config passed to _MiSslTunnelInstInit")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_STATE
                Throw New System.Exception("Error, bad state found in MiTunnelInstance.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CA
                Throw New System.Exception("No certificate authority found in MiTunnelInstance")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SOCK_ERROR
                Throw New System.Exception("Error setting up IP sockets.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CONNECT
                Throw New System.Exception("No connection configured.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_RESPONSE
                Throw New System.Exception("Bad response to transaction.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_RESULT_ERROR
                Throw New System.Exception("Transaction error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_KEYGEN_ERROR
                Throw New System.Exception("Key generation error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_X509_ERROR
                Throw New System.Exception("Encryption error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_MISSL_INIT_ERROR
                Throw New System.Exception("MiSsl INIT Error")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_PENDING
                Throw New System.Exception("Still waiting for supervisor approval of new certificate.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_QUEUED
                Throw New System.Exception("transaction is queued.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_REJECTED
                Throw New System.Exception("transaction rejected.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_UNKNOWN
                Throw New System.Exception("transaction status unknown.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CERT
                Throw New System.Exception("No Certifiate received")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_CERT_NO_MATCH
                Throw New System.Exception("Certificate mismatch.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_TUNNEL_FAIL
                Throw New System.Exception("Tunnel Failure.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_CA
                Throw New System.Exception("Duplicate certificate authority.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_TUNNEL
                Throw New System.Exception("Duplicate tunnel.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_PARAM
                Throw New System.Exception("Bad Paramter.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS
                '' Success
                Return
            Case Else
                Throw New System.Exception("Unknown Response.")
        End Select
    End Sub
    ''' <summary>
    ''' The worker calls this in the CERT_REQUEST_NOT_SENT state; a normal return means the native
    ''' call reported MST_SUCCESS.
    ''' </summary>
    Public Sub InstSendCertRequest()
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Select Case MiSslTunnelDllWrapper._MiSslTunnelInstSendCertRequest(m_hMiSslTunnel)
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_CONFIG
                Throw New System.Exception("Error, bad config passed to _MiSslTunnelInstInit")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_STATE
                Throw New System.Exception("Error, bad state found in MiTunnelInstance.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CA
                Throw New System.Exception("No certificate authority found in MiTunnelInstance")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SOCK_ERROR
                Throw New System.Exception("Error setting up IP sockets.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CONNECT
                Throw New System.Exception("No connection configured.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_RESPONSE
                Throw New System.Exception("Bad response to transaction.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_RESULT_ERROR
                Throw New System.Exception("Transaction error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_KEYGEN_ERROR
                Throw New System.Exception("Key generation error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_X509_ERROR
                Throw New System.Exception("Encryption error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_MISSL_INIT_ERROR
                Throw New System.Exception("MiSsl INIT Error")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_PENDING
                Throw New System.Exception("Still waiting for supervisor approval of new certificate.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_QUEUED
                Throw New System.Exception("transaction is queued.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_REJECTED
                Throw New System.Exception("transaction rejected.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_UNKNOWN
                Throw New System.Exception("transaction status unknown.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CERT
                Throw New System.Exception("No Certifiate received")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_CERT_NO_MATCH
                Throw New System.Exception("Certificate mismatch.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_TUNNEL_FAIL
                Throw New System.Exception("Tunnel Failure.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_CA
                Throw New System.Exception("Duplicate certificate authority.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_TUNNEL
                Throw New System.Exception("Duplicate tunnel.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_PARAM
                Throw New System.Exception("Bad Paramter.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS
                '' Success
                Return
            Case Else
                Throw New System.Exception("Unknown Response.")
        End Select
    End Sub
    ''' <summary>
    ''' Returns the raw result code rather than throwing, so the caller can treat MST_SUCCESS,
    ''' MST_STATUS_PENDING and MST_STATUS_QUEUED as different outcomes.
    ''' </summary>
    Public Function InstQueryCertificateStatus() As MiSslTunnelDllWrapper.MiSslTunnelResult_t
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Return MiSslTunnelDllWrapper._MiSslTunnelInstQueryCertificateStatus(m_hMiSslTunnel)
    End Function ' miSslTunnelQueryCertificateStatus
    ''' <summary>
    ''' Also returns the raw code without checking it, so a failed retrieval shows up only in this
    ''' value, not as an exception from this class.
    ''' </summary>
    Public Function InstRetrieveCertificate() As MiSslTunnelDllWrapper.MiSslTunnelResult_t
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Return MiSslTunnelDllWrapper._MiSslTunnelInstRetrieveCertificate(m_hMiSslTunnel)
    End Function ' miSslTunnelRetrieveCertificate
    ''' <summary>
    ''' The worker calls this in the READY_TO_GO state. It returns on MST_SUCCESS, and every other
    ''' code throws with the same messages as the other action methods.
    ''' </summary>
    Public Sub InstStartTunnels()
        If m_hMiSslTunnel = IntPtr.Zero Then
            Throw New System.Exception("MiSslTunnel must be initialized before Calling QueryStatus. Call New()")
        End If
        Select Case MiSslTunnelDllWrapper._MiSslTunnelInstStartTunnels(m_hMiSslTunnel)
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_CONFIG
                Throw New System.Exception("Error, bad config passed to _MiSslTunnelInstInit")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_STATE
                Throw New System.Exception("Error, bad state found in MiTunnelInstance.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CA
                Throw New System.Exception("No certificate authority found in MiTunnelInstance")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SOCK_ERROR
                Throw New System.Exception("Error setting up IP sockets.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CONNECT
                Throw New System.Exception("No connection configured.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_RESPONSE
                Throw New System.Exception("Bad response to transaction.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_RESULT_ERROR
                Throw New System.Exception("Transaction error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_KEYGEN_ERROR
                Throw New System.Exception("Key generation error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_X509_ERROR
                Throw New System.Exception("Encryption error.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_MISSL_INIT_ERROR
                Throw New System.Exception("MiSsl INIT Error")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_PENDING
                Throw New System.Exception("Still waiting for supervisor approval of new certificate.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_QUEUED
                Throw New System.Exception("transaction is queued.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_REJECTED
                Throw New System.Exception("transaction rejected.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_UNKNOWN
                Throw New System.Exception("transaction status unknown.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_NO_CERT
                Throw New System.Exception("No Certifiate received")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_CERT_NO_MATCH
                Throw New System.Exception("Certificate mismatch.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_TUNNEL_FAIL
                Throw New System.Exception("Tunnel Failure.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_CA
                Throw New System.Exception("Duplicate certificate authority.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_DUP_TUNNEL
                Throw New System.Exception("Duplicate tunnel.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_BAD_PARAM
                Throw New System.Exception("Bad Paramter.")
            Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS
                '' Success
                Return
            Case Else
                Throw New System.Exception("Unknown Response.")
        End Select
    End Sub ' miSslStartTunnels

    ''' <summary>
    ''' Writes a fixed template in place of any existing file. The tunnel address fills the LDAP
    ''' URL, the alias section name, its host line and the SAN entry, and the local port goes on the
    ''' local line. The remote line is read from the application settings rather than taken from a
    ''' parameter.
    ''' </summary>
    Public Shared Sub CreateIniFile(ByVal sOutputIniFilename As String, ByVal sMitelTunnelIPAddress As String, ByVal iLocalPort As Integer, ByVal bDebugLogging As Boolean)
        If IO.File.Exists(sOutputIniFilename) Then IO.File.Delete(sOutputIniFilename)
        Using swIniFile As New IO.StreamWriter(sOutputIniFilename)
            swIniFile.WriteLine("[global]")
            swIniFile.WriteLine("# The global section contains basic program configuration.")
            ' Only the loglevel line differs between the two branches: WARNING unless
            ' bDebugLogging is True.
            If bDebugLogging = False Then
                swIniFile.WriteLine("loglevel = WARNING")
                swIniFile.WriteLine("# log levels include DEBUG, INFO, WARNING, ERROR, NOLOG")
                swIniFile.WriteLine("# These get rapidly more severe.")
            Else
                swIniFile.WriteLine("loglevel = debug")
                swIniFile.WriteLine("# log levels include DEBUG, INFO, WARNING, ERROR, NOLOG")
                swIniFile.WriteLine("# These get rapidly more severe.")
            End If
            swIniFile.WriteLine()
            swIniFile.WriteLine("[tunnel]")
            swIniFile.WriteLine("type = LDAP")
            swIniFile.WriteLine("ldapURL = ldap://" + sMitelTunnelIPAddress)
            swIniFile.WriteLine()
            swIniFile.WriteLine("[alias:" + sMitelTunnelIPAddress + "]")
            swIniFile.WriteLine("host = " + sMitelTunnelIPAddress)
            swIniFile.WriteLine("certAlias = SIP Client")
            swIniFile.WriteLine("method = AUTH-DN")
            swIniFile.WriteLine()
            swIniFile.WriteLine()
            swIniFile.WriteLine("[cert:SIP_Client]")
            swIniFile.WriteLine("type = LDAP")
            swIniFile.WriteLine("subject = CN=SIP Client, OU=Jordan's Generic SIP Gateway, O=MiTel, L=Dallas, ST=TX, C=US")
            swIniFile.WriteLine()
            swIniFile.WriteLine("[misslLocal]")
            swIniFile.WriteLine("SAN = dNSNAME:" + sMitelTunnelIPAddress)
            ' Binds the local end to the loopback interface on iLocalPort; the worker passes 6810,
            ' so that port appears on this line.
            swIniFile.WriteLine("local = 127.0.0.1:" + iLocalPort.ToString())
            ' The remote address and port are read from the settings at write time. The worker
            ' only generates the file when it is missing, so later changes to these settings reach
            ' the file only after it is deleted.
            swIniFile.WriteLine("remote = " + Aliasing.SettingsAccess.Settings.MitelSRCIPAddress + ":" + Aliasing.SettingsAccess.Settings.MitelSRCPort)
            swIniFile.WriteLine("[security]")
            swIniFile.WriteLine("gateway = http://gateway.example/")
            swIniFile.WriteLine("proxy = DISABLE")
            swIniFile.Close()
        End Using
    End Sub
End Class
