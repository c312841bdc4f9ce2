' Declares bindings to the native MiSslTunnel.dll library, with result, status and cipher enums
' that mirror its integer codes. The instance calls open a handle from a config name and password,
' take it through generating, sending, querying and retrieving a certificate, and then start the
' tunnels. The SRTP calls build a decrypting cipher context, decrypt RTP packets with it and free
' it. Every import uses cdecl, and native handles travel as IntPtr until the matching release or
' free call.
Imports System.Runtime.InteropServices

Public Module MiSslTunnelDllWrapper
    ''' <summary>
    ''' Members after UNINITIALIZED implicitly take 1 through 6, so this order must equal the native
    ''' numbering; reordering changes what _MiSslTunnelInstQueryStatus appears to return.
    ''' </summary>
    Public Enum MiSslTunnelStatus_t
        UNINITIALIZED = 0
        CA_NOT_CREATED
        CERT_REQUEST_NOT_CREATED
        CERT_REQUEST_NOT_SENT
        AWAITING_CERTIFICATE
        READY_TO_GO
        TUNNELS_RUNNING
    End Enum

    ''' <summary>
    ''' Only MST_SUCCESS is zero, and the rest count up from 1 to MST_BAD_PARAM at 20, so any
    ''' nonzero result means something other than success.
    ''' </summary>
    Public Enum MiSslTunnelResult_t
        MST_SUCCESS = 0
        MST_BAD_CONFIG
        MST_BAD_STATE
        MST_NO_CA
        MST_SOCK_ERROR
        MST_NO_CONNECT
        MST_BAD_RESPONSE
        MST_RESULT_ERROR
        MST_KEYGEN_ERROR
        MST_X509_ERROR
        MST_MISSL_INIT_ERROR
        MST_STATUS_PENDING
        MST_STATUS_QUEUED
        MST_STATUS_REJECTED
        MST_STATUS_UNKNOWN
        MST_NO_CERT
        MST_CERT_NO_MATCH
        MST_TUNNEL_FAIL
        MST_DUP_CA
        MST_DUP_TUNNEL
        MST_BAD_PARAM
    End Enum

    'typedef enum mi_cipher
    Public Enum MiCipherEnum_t
        NULL_CIPHER = 0
        ''' <summary>
        ''' The jump to 5 gives the members that follow the values 6, 7, 8 and 9
        ''' (MITEL_CIPHER_LAST_CIPHER).
        ''' </summary>
        MITEL_AES_CM_128 = 5
        XF_CIPHER_AES_CM_128
        XF_CIPHER_AES_CM_128_HMAC_SHA1_80
        XF_CIPHER_AES_CM_128_HMAC_SHA1_32
        MITEL_CIPHER_LAST_CIPHER
    End Enum

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelCreateInstance",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelCreateInstance(ByRef pInstance As IntPtr, pszConfigName As String,
                                        pszPassword As String) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstQueryStatus",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstQueryStatus(pInstance As IntPtr) As MiSslTunnelStatus_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelReleaseInstance",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Sub _MiSslTunnelReleaseInstance(pInstance As IntPtr)
    End Sub

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstGenerateCertRequest",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstGenerateCertRequest(pInstance As IntPtr) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstSendCertRequest",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstSendCertRequest(pInstance As IntPtr) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstQueryCertificateStatus",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstQueryCertificateStatus(pInstance As IntPtr) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstRetrieveCertificate",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstRetrieveCertificate(pInstance As IntPtr) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSslTunnelInstStartTunnels",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSslTunnelInstStartTunnels(pInstance As IntPtr) As MiSslTunnelResult_t
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSRTP_InitDecryptCipherCtxB64",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSRTP_InitDecryptCipherCtxB64(MiCipherType As MiCipherEnum_t, pszKey As String,
                                             pszSessionSaltingKey As String) As IntPtr
    End Function

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSRTP_CTX_free",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Sub _MiSRTP_CTX_free(pSrtpCipherCtx As IntPtr)
    End Sub

    <DllImport("MiSslTunnel.dll", EntryPoint:="_MiSRTP_DecryptRtpPacket",
               CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Function _MiSRTP_DecryptRtpPacket(ByVal pSrtpCipherCtx As IntPtr,
                                      ByVal pInBuffer As Byte(),
                                      ByVal pOutBuffer As Byte(),
                                      ByRef pPacketSizeas As UInt32) As Integer
    End Function
End Module
