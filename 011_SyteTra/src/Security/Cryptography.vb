Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


Namespace Security

Public Class Cryptography
    'A default private key, in base-64 format.
    Private Const defaultPrivateKey As String = "AQIDBAUGBwg="

    '8k read buffer
    Private Const BUFFERSIZE As Integer = 8192

    'A default key object
    Private Shared _defaultKey As DESCryptoServiceProvider = Nothing

    'Used to create a private key. An IV must be created at the same time.
    '(You'll need to share the key AND IV with whoever will be decrypting.)
    Public Shared Function GetCrypto(ByVal Key As String, ByVal IV As String) As DESCryptoServiceProvider
        If Key Is Nothing Then Return DefaultKey
        Dim descsp As Object = New DESCryptoServiceProvider
        Dim encoding As New ASCIIEncoding
        Dim bytekey As Object
        bytekey = encoding.GetBytes(Key.Substring(0, 8))
        descsp.Key = bytekey
        descsp.IV = bytekey
        Return descsp
    End Function

    'Retrieves the default encryption key. This default key is only suitable for
    'encrypting/decrypting text stored/retrieved in/from a *trusted* environment.
    'The strings are trivially easy to decrypt, however, and should NOT be used
    'for encryption/decryption over an insecure medium (i.e. HTTPS/SSL should be 
    'used when fetching the text from an untrusted source!)
    '
    'This property is Private because we don't allow other assemblies to directly
    'encrypt/decrypt with the default key. Instead, this class simply provides
    'Encrypt() and Decrypt() functions.
    Private Shared ReadOnly Property DefaultKey() As SymmetricAlgorithm
        Get
            If _defaultKey Is Nothing Then
                _defaultKey = New DESCryptoServiceProvider

                'Use the default key
                _defaultKey.Key = Convert.FromBase64String(defaultPrivateKey)
                _defaultKey.IV = Convert.FromBase64String(defaultPrivateKey)
            End If

            Return _defaultKey
        End Get
    End Property

    ''' <summary>
    ''' Encrypts a string, and returns it as a base-64 string
    ''' </summary>
    ''' <param name="plainText">Text to encrypt</param>
    ''' <param name="key">
    ''' Optional: A key to use for encrypting. If not provided, default
    ''' key will be used instead.
    ''' </param>
    Public Shared Function Encrypt(ByVal plainText As String, Optional ByVal key As SymmetricAlgorithm = Nothing) As String
        'If no key provided, use the default key
        If key Is Nothing Then key = DefaultKey
        Try

            Dim memStream As New MemoryStream()
            Dim cryptStream As New CryptoStream(memStream, key.CreateEncryptor, CryptoStreamMode.Write)
            Dim writer As New StreamWriter(cryptStream)
            writer.WriteLine(plainText)
            writer.Close()
            cryptStream.Close()

            Dim buffer As Byte() = memStream.ToArray
            memStream.Close()
            Return (Convert.ToBase64String(buffer, 0, buffer.Length))
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Decrypts a base-64 string
    ''' </summary>
    ''' <param name="cypherText">Text to decrypt</param>
    ''' <param name="key">
    ''' Optional: A key to use for decrypting. If not provided, default
    ''' key will be used instead.
    ''' </param>
    Public Shared Function Decrypt(ByVal cypherText As String, Optional ByVal key As SymmetricAlgorithm = Nothing) As String
        'If no key provided, use the default key
        If key Is Nothing Then key = DefaultKey

        Dim result As String = String.Empty
        Try
            Dim memStream As New MemoryStream(Convert.FromBase64String(cypherText))
            Dim cryptStream As New CryptoStream(memStream, key.CreateDecryptor, CryptoStreamMode.Read)
            Dim reader As New StreamReader(cryptStream)
            result = reader.ReadToEnd
            reader.Close()
            cryptStream.Close()
            memStream.Close()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Encrypts a file (any size) and saves it to another file.
    ''' </summary>
    ''' <param name="inputFilename">Name of the file to encrypt</param>
    ''' <param name="outputFilename">Name of the output, encrypted file</param>
    ''' <param name="key">
    ''' Optional, key to encrypt the file with. If not provided, the default
    ''' key will be used.
    ''' </param>
    Public Shared Sub EncryptFile(ByVal inputFilename As String, ByVal outputFilename As String, Optional ByVal key As SymmetricAlgorithm = Nothing)
        'If no key provided, use the default key
        If key Is Nothing Then key = DefaultKey

        'Our streams and cryptostream
        Dim encryptStream As FileStream = Nothing
        Dim decryptedStream As FileStream = Nothing
        Dim cryptStream As CryptoStream = Nothing

        Try
            encryptStream = New FileStream(inputFilename, FileMode.Open, FileAccess.Read)
            decryptedStream = New FileStream(outputFilename, FileMode.Create, FileAccess.Write)
            cryptStream = New CryptoStream(decryptedStream, key.CreateEncryptor, CryptoStreamMode.Write)

            'Process our data
            Dim buffer(BUFFERSIZE) As Byte
            Do
                Dim availableData As Integer = encryptStream.Read(buffer, 0, buffer.Length - 1)
                If availableData = 0 Then Exit Do 'We're finished!
                cryptStream.Write(buffer, 0, availableData)
            Loop
            cryptStream.Flush()

        Catch ex As Exception
            Logging.TraceError(ex)
            Throw
        Finally
            'Cleanup: Close all our streams 
            If Not cryptStream Is Nothing Then
                cryptStream.Close()
                cryptStream.Dispose()
            End If
            cryptStream = Nothing

            If Not encryptStream Is Nothing Then
                encryptStream.Close()
                encryptStream.Dispose()
            End If
            encryptStream = Nothing

            If Not decryptedStream Is Nothing Then
                decryptedStream.Close()
                decryptedStream.Dispose()
            End If
            decryptedStream = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts a file (any size) and saves it to another file.
    ''' </summary>
    ''' <param name="inputFilename">Name of the file to decrypt</param>
    ''' <param name="outputFilename">Name of the output, decrypted file</param>
    ''' <param name="key">
    ''' Optional, key to decrypt the file with. If not provided, the default
    ''' key will be used.
    ''' </param>
    Public Shared Sub DecryptFile(ByVal inputFilename As String, ByVal outputFilename As String, Optional ByVal key As SymmetricAlgorithm = Nothing)
        'If no key provided, use the default key
        If key Is Nothing Then key = DefaultKey

        'Our streams and cryptostream
        Dim encryptStream As FileStream = Nothing
        Dim decryptedStream As FileStream = Nothing
        Dim cryptStream As CryptoStream = Nothing

        Try
            encryptStream = New FileStream(inputFilename, FileMode.Open, FileAccess.Read)
            decryptedStream = New FileStream(outputFilename, FileMode.Create, FileAccess.Write)
            cryptStream = New CryptoStream(encryptStream, key.CreateDecryptor, CryptoStreamMode.Read)

            'Process our data
            Dim buffer(BUFFERSIZE) As Byte
            Do
                Dim availableData As Integer = cryptStream.Read(buffer, 0, buffer.Length - 1)
                If availableData = 0 Then Exit Do 'We're finished!
                decryptedStream.Write(buffer, 0, availableData)
            Loop
            decryptedStream.Flush()

        Catch ex As Exception
            Logging.TraceError(ex)
            If Not decryptedStream Is Nothing Then
                decryptedStream.Close()
                File.Delete(outputFilename)
            End If
            Throw
        Finally
            'Cleanup: Close all our streams
            If Not decryptedStream Is Nothing Then
                decryptedStream.Close()
                decryptedStream.Dispose()
            End If
            decryptedStream = Nothing

            If Not cryptStream Is Nothing Then
                cryptStream.Close()
                cryptStream.Dispose()
            End If
            cryptStream = Nothing

            If Not encryptStream Is Nothing Then
                encryptStream.Close()
                encryptStream.Dispose()
            End If
            encryptStream = Nothing
        End Try

    End Sub

End Class
End Namespace
