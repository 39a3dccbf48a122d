''' <summary>
''' Defines the per-connection login record. Each new record keeps the login name, the password, the
''' index of the socket slot it came from, and a random certificate number drawn when it is created.
''' </summary>
Module ModUser

    Public Class User

        Public Login As String
        Public Pass As String
        Public Cert As String
        Public SocketIndex As Integer

        Public Sub New(ByVal ID As String, ByVal Password As String, ByVal SocketIndex As Integer)
            Login = ID
            Pass = Password
            Cert = NextCert(5000, 30000)
            Me.SocketIndex = SocketIndex
        End Sub

        Private Shared ReadOnly CertRng As New System.Security.Cryptography.RNGCryptoServiceProvider

        ''' <summary>
        ''' Returns a uniform value from Min to Max inclusive. For 5000..30000, Range is 25001 and
        ''' Limit is 4294946791; draws at or above Limit are redrawn, so every remainder is equally
        ''' likely.
        ''' </summary>
        Private Shared Function NextCert(ByVal Min As Integer, ByVal Max As Integer) As Integer
            Dim Bytes(3) As Byte
            Dim Range As UInteger = CUInt(Max - Min + 1)
            Dim Limit As UInteger = (UInteger.MaxValue \ Range) * Range
            Dim Value As UInteger
            Do
                CertRng.GetBytes(Bytes)
                Value = BitConverter.ToUInt32(Bytes, 0)
            Loop While Value >= Limit
            Return Min + CInt(Value Mod Range)
        End Function

    End Class

End Module
