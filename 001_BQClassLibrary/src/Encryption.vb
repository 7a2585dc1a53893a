Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

Public Class Encryption
#Region "private members"
    Private Shared m_Key(7) As Byte
    Private Shared m_IV(7) As Byte
#End Region

    'Enumeration containing the different providers
    Public Enum Provider As Integer
        DES
        RC2
        Rijndael
        TripleDES
    End Enum
    Public Sub New()
        'default constructor
    End Sub

    Public Function Encrypt(ByVal strIP As String) As String
        ' convert IP to array of bytes
        Dim byteIP As Byte() = Encoding.ASCII.GetBytes(strIP)

        'initialize the crypto stream
        Dim memStream As New MemoryStream()
        Dim cryptStream As CryptoStream
        Dim DES As New DESCryptoServiceProvider()
        DES.Key = Encoding.ASCII.GetBytes("CHANGEME")
        DES.IV = Encoding.ASCII.GetBytes("CHANGEME")
        cryptStream = New CryptoStream(memStream, DES.CreateEncryptor(), CryptoStreamMode.Write)
        Try
            cryptStream.Write(byteIP, 0, byteIP.Length)
        Catch ex As Exception
            Throw New Exception("Error while writing encrypted data to the stream: " & vbLf + ex.Message)
        End Try
        cryptStream.FlushFinalBlock()
        cryptStream.Close()

        ' convert encrypted data to string
        Dim strIPEncrypted As String = Encoding.GetEncoding(28591).GetString(memStream.ToArray())

        Return strIPEncrypted
    End Function
    Public Function Decrypt(ByVal str As String) As String
        ' convert IP to array of bytes
        Dim byteIP As Byte() = Encoding.GetEncoding(28591).GetBytes(str)

        'initialize the crypto stream
        Dim memStream As New MemoryStream()
        Dim cryptStream As CryptoStream
        Dim DES As New DESCryptoServiceProvider()
        DES.Key = Encoding.ASCII.GetBytes("CHANGEME")
        DES.IV = Encoding.ASCII.GetBytes("CHANGEME")
        cryptStream = New CryptoStream(memStream, DES.CreateDecryptor(), CryptoStreamMode.Write)
        Try
            cryptStream.Write(byteIP, 0, byteIP.Length)
        Catch ex As Exception
            Throw New Exception("Error while writing encrypted data to the stream: " & vbLf + ex.Message)
        End Try
        cryptStream.FlushFinalBlock()
        cryptStream.Close()

        ' convert encrypted data to string
        Dim strIPEncrypted As String = Encoding.ASCII.GetString(memStream.ToArray())

        Return strIPEncrypted
    End Function

    Public Shared Function EncryptData(ByVal strData As String) As String
        Dim byteData() As Byte = Nothing
        If strData.Length > 92160 Then
            Return "Error. Data String too large. Keep within 90Kb."
        End If

        m_Key = Encoding.ASCII.GetBytes("CHANGEME")
        m_IV = Encoding.ASCII.GetBytes("CHANGEME")
        strData = String.Format("{0,5:00000}", strData.Length) & Convert.ToString(strData)
        ReDim byteData((strData.Length) - 1)
        ' Convert string data into Byte() var

        Dim utfD As New ASCIIEncoding()
        utfD.GetBytes(strData, 0, strData.Length, byteData, 0)
        ' Declare new instance of .NET encryption object
        Dim objDES As New DESCryptoServiceProvider()
        ' Declare cryptostream, encryption interface (con't) 
        Dim objEncryptor As ICryptoTransform = objDES.CreateEncryptor(m_Key, m_IV)
        Dim encryptDataStream As New MemoryStream(byteData)
        ' Declare cryptostream, encryption streams (con't)
        Dim objCryptoStream As New CryptoStream(encryptDataStream, objEncryptor, CryptoStreamMode.Read)
        ' Declare a memory stream object for reading encrypted to        
        Dim getStream As New MemoryStream()
        Dim byteBuf(1023) As Byte
        Dim intRead As Integer
        ' Perform the actual encryption
        Do
            intRead = objCryptoStream.Read(byteBuf, 0, 1024)
            If intRead <> 0 Then
                getStream.Write(byteBuf, 0, intRead)
            End If
        Loop While intRead > 0
        If getStream.Length = 0 Then
            Return ""
        End If

        'convert data back to string format
        Dim strFinalData As String
        strFinalData = Convert.ToBase64String(getStream.GetBuffer(), 0, CInt(getStream.Length))

        Return strFinalData

    End Function

    Public Shared Function DecryptData(ByVal strData As String) As String
        m_Key = Encoding.ASCII.GetBytes("CHANGEME")
        m_IV = Encoding.ASCII.GetBytes("CHANGEME")

        Dim byteTempStorage() As Byte
        Dim intBlockLoops As Integer = 0, intFileLength As Long, intWorkLength As Long

        ' Declare a new instance of .NET encryption object
        Dim objDES As New DESCryptoServiceProvider()
        ' Declare cryptostream, encryption interface
        Dim objDecryptor As System.Security.Cryptography.ICryptoTransform _
                                    = objDES.CreateDecryptor(m_Key, m_IV)
        ' Declare cryptostream, encryption streams
        Dim getStream As New MemoryStream()
        Dim objCryptoStream As New CryptoStream(getStream, _
                                    objDecryptor, CryptoStreamMode.Write)

        ' convert the base 64 string into bytes before trying to decrypt
        ReDim byteTempStorage((strData.Length) - 1)
        Try
            'create array of bytes from base64 string
            byteTempStorage = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)
        Catch ex As Exception
            Return "Error. Input Data is not base64 encoded."
        End Try

        ' read entire file from cryptogram
        intFileLength = 0
        intWorkLength = strData.Length
        Try
            While intWorkLength >= intFileLength
                objCryptoStream.Write(byteTempStorage, 0, byteTempStorage.Length)
                intFileLength = getStream.Length + Convert.ToUInt32((byteTempStorage.Length) \ objDES.BlockSize * objDES.BlockSize)
            End While
            objCryptoStream.FlushFinalBlock()

            'now get string from bytes
            Dim strReturnString As String
            Dim utfD As New ASCIIEncoding()
            strReturnString = utfD.GetString(getStream.GetBuffer(), 0, CInt(getStream.Length))

            Dim intLength As Integer = Convert.ToInt32(strReturnString.Substring(0, 5))      'get original data length
            strReturnString = strReturnString.Substring(5, intLength)

            'retrieve the final decrypted string
            Dim intLen As Long = getStream.Length
            Return strReturnString

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function
End Class
