' Stand-in for the STUN client of LumiSoft.Net, which is not served. Only what 002_CylaRia calls:
' Query sends one STUN binding request (RFC 5389) from the caller's socket and reads the mapped
' (public) address from the answer. No answer within 3 seconds gives UdpBlocked.
Imports System.Net
Imports System.Net.Sockets

Namespace LumiSoft.Net.STUN.Client

    Public Enum STUN_NetType
        UdpBlocked
        OpenInternet
        BehindNat
    End Enum

    Public Class STUN_Result
        Public Sub New(eNetType As STUN_NetType, oPublicEndPoint As IPEndPoint)
            NetType = eNetType
            PublicEndPoint = oPublicEndPoint
        End Sub
        Public ReadOnly Property NetType As STUN_NetType
        Public ReadOnly Property PublicEndPoint As IPEndPoint
    End Class

    Public Class STUN_Client
        Private Const MagicCookie As UInteger = &H2112A442UI

        Public Shared Function Query(sHost As String, iPort As Integer, oSocket As Socket) As STUN_Result
            Dim oServer As New IPEndPoint(Array.Find(Dns.GetHostAddresses(sHost), Function(a) a.AddressFamily = AddressFamily.InterNetwork), iPort)
            Dim bRequest(19) As Byte
            bRequest(1) = 1 ' Binding request, no attributes
            Array.Copy(BigEndian(MagicCookie), 0, bRequest, 4, 4)
            Dim bTransaction(11) As Byte
            Call New Random().NextBytes(bTransaction)
            Array.Copy(bTransaction, 0, bRequest, 8, 12)
            oSocket.SendTo(bRequest, oServer)

            Dim bAnswer(1499) As Byte
            Dim iLength As Integer
            oSocket.ReceiveTimeout = 3000
            Try
                iLength = oSocket.ReceiveFrom(bAnswer, CType(New IPEndPoint(IPAddress.Any, 0), EndPoint))
            Catch ex As SocketException
                Return New STUN_Result(STUN_NetType.UdpBlocked, Nothing)
            End Try
            If iLength < 20 OrElse bAnswer(0) <> 1 OrElse bAnswer(1) <> 1 Then Throw New Exception("STUN server gave no binding success response.")

            Dim iOffset As Integer = 20
            While iOffset + 4 <= iLength
                Dim iType As Integer = bAnswer(iOffset) * 256 + bAnswer(iOffset + 1)
                Dim iAttributeLength As Integer = bAnswer(iOffset + 2) * 256 + bAnswer(iOffset + 3)
                If (iType = &H20 OrElse iType = &H1) AndAlso bAnswer(iOffset + 5) = 1 Then
                    ' XOR-MAPPED-ADDRESS masks port and address with the magic cookie; MAPPED-ADDRESS does not.
                    Dim bMask() As Byte = If(iType = &H20, BigEndian(MagicCookie), New Byte(3) {})
                    Dim iMappedPort As Integer = (bAnswer(iOffset + 6) Xor bMask(0)) * 256 + (bAnswer(iOffset + 7) Xor bMask(1))
                    Dim bAddress(3) As Byte
                    For i As Integer = 0 To 3
                        bAddress(i) = bAnswer(iOffset + 8 + i) Xor bMask(i)
                    Next
                    Dim oMapped As New IPEndPoint(New IPAddress(bAddress), iMappedPort)
                    Dim oLocal = CType(oSocket.LocalEndPoint, IPEndPoint)
                    Return New STUN_Result(If(oMapped.Address.Equals(oLocal.Address), STUN_NetType.OpenInternet, STUN_NetType.BehindNat), oMapped)
                End If
                iOffset += 4 + ((iAttributeLength + 3) \ 4) * 4
            End While
            Throw New Exception("STUN response holds no mapped address.")
        End Function

        Private Shared Function BigEndian(iValue As UInteger) As Byte()
            Return {CByte(iValue >> 24), CByte((iValue >> 16) And &HFF), CByte((iValue >> 8) And &HFF), CByte(iValue And &HFF)}
        End Function
    End Class

End Namespace
