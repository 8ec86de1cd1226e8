Option Strict On

Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Class Encrypt
    Inherits RSObject

    Private m_strPrivateKey As String
    Private m_objAlgorithm As SymmetricAlgorithm
    Private m_intBlockSize As Int32
    Private m_intKeySize As Int32
    Private m_strInitialisationVector As String

    Private Const m_strDEFAULT_ALGORITHM As String = "Rijndael"
    Private Const m_intDEFAULT_BLOCK_SIZE As Int32 = 256
    Private Const m_intDEFAULT_KEY_SIZE As Int32 = 256

    Public Sub New(ByVal v_strErrorLogDirectory As String, ByVal v_strApplicationName As String, ByVal v_strPrivateKey As String, ByVal v_strInitialisationVector As String)
        MyBase.New(v_strErrorLogDirectory, v_strApplicationName)
        Try
            Me.PrivateKey = v_strPrivateKey
            Me.InitialisationVector = v_strInitialisationVector

            Me.KeySize = m_intDEFAULT_KEY_SIZE
            Me.BlockSize = m_intDEFAULT_BLOCK_SIZE

            m_objAlgorithm = SymmetricAlgorithm.Create(m_strDEFAULT_ALGORITHM)
        Catch ex As Exception
        End Try

    End Sub

    Public Function EncryptString(ByVal v_strStringToEncrypt As String, ByRef r_strBase64EncryptedString As String) As ClassResult
        Dim objCryptoStream As CryptoStream
        Dim objMemoryStream As MemoryStream
        Dim objStreamWriter As StreamWriter
        Dim bytEncryptedBytesArray() As Byte

        Try
            m_objAlgorithm.BlockSize = BlockSize   'set the algorithm block size - should always be block size of the character strings being used
            m_objAlgorithm.KeySize = KeySize    'set the key size fo the algorithm

            objMemoryStream = New MemoryStream   'used to create an in-memory image of the encryption
            Dim objICryptoTransform As ICryptoTransform = m_objAlgorithm.CreateEncryptor(KeyBytes(), InitialisationVectorBytes())  'initialise the simple encryption transform
            'encrypt the string using the routine defined in the ICryptoTransform interface
            objCryptoStream = New CryptoStream(objMemoryStream, objICryptoTransform, CryptoStreamMode.Write)
            objStreamWriter = New StreamWriter(objCryptoStream)     'write the encrypted bytes to the in-memory stream
            objStreamWriter.Write(v_strStringToEncrypt)  'write the input string to the Crypto stream
            objStreamWriter.Flush() 'flush the Crypto stream so all characters are transfered
            objCryptoStream.FlushFinalBlock()

            ReDim bytEncryptedBytesArray(CInt(objMemoryStream.Length - 1))  'create an array to hold the encrypted bytes
            objMemoryStream.Position = 0    'set stream back to start
            objMemoryStream.Read(bytEncryptedBytesArray, 0, CInt(objMemoryStream.Length))   'read from the memory stream to encrypted bytes array
            r_strBase64EncryptedString = Convert.ToBase64String(bytEncryptedBytesArray)  'convert the encrypted bytes array into base64 for ease of storage
            EncryptString = ClassResult.RESULT_SUCESSFUL
        Catch Ex As Exception
            EncryptString = ClassResult.RESULT_ERROR_GENERAL
        Finally
            If objCryptoStream IsNot Nothing Then objCryptoStream.Close()
            If objStreamWriter IsNot Nothing Then objStreamWriter.Close()
            If objMemoryStream IsNot Nothing Then objMemoryStream.Close()
        End Try
    End Function

    Public Function Decrypt(ByVal v_strBase64EncryptedString As String, ByRef r_strDecryptedString As String) As ClassResult

        Dim objCryptoStream As CryptoStream
        Dim objMemoryStream As MemoryStream
        Dim objStreamReader As StreamReader
        Dim bytDecryptedBytes() As Byte

        Try
            m_objAlgorithm.BlockSize = BlockSize   'set the algorithm block size - should always be block size of the character strings being used
            m_objAlgorithm.KeySize = KeySize    'set the key size for the algorithm

            bytDecryptedBytes = Convert.FromBase64String(v_strBase64EncryptedString)   'get the encrypted bytes from the base64 string
            objMemoryStream = New MemoryStream(bytDecryptedBytes)  'used to create an in-memory image of the encrypted byte array
            objMemoryStream.Position = 0    'ensure that the stream is set to the start

            Dim objICryptoTransform As ICryptoTransform = m_objAlgorithm.CreateDecryptor(KeyBytes(), InitialisationVectorBytes())  'initialise the simple decryptiontransform
            'decrpt the string 
            objCryptoStream = New CryptoStream(objMemoryStream, objICryptoTransform, CryptoStreamMode.Read)
            objStreamReader = New StreamReader(objCryptoStream)    'read the decrypted bytes to the in-memory stream and obtain the decrypted string
            r_strDecryptedString = objStreamReader.ReadToEnd()

            Decrypt = ClassResult.RESULT_SUCESSFUL
        Catch ex As Exception
            Decrypt = ClassResult.RESULT_ERROR_GENERAL
        Finally
            If objCryptoStream IsNot Nothing Then objCryptoStream.Close()
            If objStreamReader IsNot Nothing Then objStreamReader.Close()
            If objMemoryStream IsNot Nothing Then objMemoryStream.Close()
        End Try
    End Function

    Private Function KeyBytes() As Byte()
        Dim intKeyBytes As Int32
        Try
            intKeyBytes = CInt((KeySize / 8) - 1)
            Return StringToBytes(PrivateKey, intKeyBytes)
        Catch ex As Exception
            KeyBytes = Nothing
        End Try
    End Function

    Private Function InitialisationVectorBytes() As Byte()
        Try
            Return Me.StringToBytes(Me.InitialisationVector, CInt((Me.BlockSize / 8) - 1))
        Catch ex As Exception
            InitialisationVectorBytes = Nothing
        End Try
    End Function

    Private Function StringToBytes(ByVal v_strStringToConvert As String, ByVal v_intSize As Int32) As Byte()
        Try
            'create an array of bytes for the input string - one byte per character
            Dim bytStringArray(v_intSize) As Byte
            Dim intStringLoop As Int32
            If v_strStringToConvert.Length < 1 Then Return bytStringArray 'if none of strings have been set do nothing
            intStringLoop = v_strStringToConvert.Length

            If intStringLoop > v_intSize Then
                intStringLoop = v_intSize
            End If
            For intCounter As Int32 = 0 To intStringLoop - 1
                bytStringArray(intCounter) = Convert.ToByte(v_strStringToConvert.Chars(intCounter))
            Next
            Return bytStringArray
        Catch ex As Exception
            StringToBytes = Nothing
        End Try
    End Function

    Private ReadOnly Property TextEncoding() As UTF8Encoding
        Get
            Return New UTF8Encoding()
        End Get
    End Property

    Private Property KeySize() As Int32
        Get
            Return m_intKeySize
        End Get
        Set(ByVal Value As Int32)
            m_intKeySize = Value
        End Set
    End Property

    Private Property BlockSize() As Int32
        Get
            Return m_intBlockSize
        End Get
        Set(ByVal Value As Int32)
            m_intBlockSize = Value
        End Set
    End Property

    Private Property InitialisationVector() As String
        Get
            Return m_strInitialisationVector
        End Get
        Set(ByVal Value As String)
            m_strInitialisationVector = Value
        End Set
    End Property

    Private Property PrivateKey() As String
        Get
            Return m_strPrivateKey
        End Get
        Set(ByVal Value As String)
            m_strPrivateKey = Value
        End Set
    End Property

    Public Enum ClassResult As Int32
        RESULT_SUCESSFUL = 1
        RESULT_ERROR_GENERAL = -1
    End Enum

End Class
