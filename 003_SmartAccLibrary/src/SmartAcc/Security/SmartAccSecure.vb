Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Namespace SmartAcc.Security
''' <summary>
''' Runs TripleDES over byte arrays, or over strings by turning text into UTF-8 bytes and encrypted
''' bytes into Base64 and back.
''' </summary>
Public Class SmartAccSecurity

#Region "Variables"

    ''' <summary>
    ''' The four public methods share this one provider, but each call builds a new encryptor or
    ''' decryptor from the current key and IV.
    ''' </summary>
    Private des As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
    Private utf8 As UTF8Encoding = New UTF8Encoding()
    Private keyValue() As Byte
    Private iVValue() As Byte

#End Region

#Region "Properties"

    ''' <summary>
    ''' A new key array takes effect on the next Encrypt or Decrypt call, since the transforms are
    ''' built on every call.
    ''' </summary>
    Public Property Key() As Byte()
        Get
            Return keyValue
        End Get
        Set(ByVal vKey As Byte())
            keyValue = vKey
        End Set
    End Property

    Public Property iV() As Byte()
        Get
            Return iVValue
        End Get
        Set(ByVal vIV As Byte())
            iVValue = vIV
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The arrays are stored without checks, so a key that is not 16 or 24 bytes, or an IV that is
    ''' not 8 bytes, fails only when a transform is created.
    ''' </summary>
    Public Sub New(ByVal key() As Byte, ByVal iV() As Byte)
        keyValue = key
        iVValue = iV
    End Sub

#End Region

#Region "Methods"

    Public Function Decrypt(ByVal bytes() As Byte) As Byte()
        Return Transform(bytes, des.CreateDecryptor(keyValue, iVValue))
    End Function

    Public Function Encrypt(ByVal bytes() As Byte) As Byte()
        Return Transform(bytes, des.CreateEncryptor(keyValue, iVValue))
    End Function

    ''' <summary>
    ''' The text must be Base64, as Encrypt(String) produces, or FromBase64String throws.
    ''' </summary>
    Public Function Decrypt(ByVal text As String) As String
        Dim input() As Byte = Convert.FromBase64String(text)
        Dim output() As Byte = Transform(input, des.CreateDecryptor(keyValue, iVValue))
        Return utf8.GetString(output)
    End Function

    ''' <summary>
    ''' For example, "abc" gives 3 UTF-8 bytes, padded to one 8-byte block, which becomes 12 Base64
    ''' characters.
    ''' </summary>
    Public Function Encrypt(ByVal text As String) As String
        Dim input() As Byte = utf8.GetBytes(text)
        Dim output() As Byte = Transform(input, des.CreateEncryptor(keyValue, iVValue))
        Return Convert.ToBase64String(output)
    End Function

    Private Function Transform(ByVal input() As Byte, ByVal cryptoTransform As ICryptoTransform) As Byte()
        ' create the necessary streams 
        Dim memStream As MemoryStream = New MemoryStream()
        Dim cryptStream As CryptoStream = New CryptoStream(memStream, cryptoTransform, CryptoStreamMode.Write)
        ' transform the bytes as requested 
        cryptStream.Write(input, 0, input.Length)
        ' This writes the padded final block, without which the last partial block would never
        ' reach memStream.
        cryptStream.FlushFinalBlock()
        ' Read the memory stream and convert it back to an array of Bytes 
        memStream.Position = 0
        ' A VB array bound is the top index, so Length - 1 gives exactly Length bytes.
        Dim result(CInt(memStream.Length - 1)) As Byte
        memStream.Read(result, 0, result.Length)
        ' close and release the streams 
        memStream.Close()
        cryptStream.Close()
        ' hand back the transformed buffer 
        Return result
    End Function

#End Region

End Class

End Namespace

''' <summary>
''' Each call returns a new 24-byte key and a new 8-byte IV, sized for the SmartAccSecurity
''' constructor.
''' </summary>
Public Class SmartAccSecureKey
    '.Active Library Smart Tripledes-----------------------------------------------
    Public Shared Function SmartTripleDesKey() As Byte()
        ' placeholder key: supply the real key here
        Return New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
    End Function

    Public Shared Function SmartTripleDesIV() As Byte()
        ' placeholder IV: supply the real IV here
        Return New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    End Function
    ' End Key TripleDes--------------------------------------------------------

End Class
