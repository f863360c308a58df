Namespace Security
    ''' <summary>
    ''' Keyed, reversible byte codec for the program's data files. Layout: salt (16 bytes), IV
    ''' (16), AES-CBC ciphertext, HMAC-SHA256 (32) over salt, IV and ciphertext. The AES and MAC
    ''' keys are derived from the key text and the salt, so Decode with another key fails the MAC
    ''' check and returns Nothing.
    ''' </summary>
    Public Module BlobCodec

        ''' <summary>
        ''' Layout sizes of an encoded blob. With a 16-byte AES block as the smallest possible
        ''' ciphertext, any valid blob is at least 16 + 16 + 16 + 32 = 80 bytes, which is what
        ''' Decode checks first.
        ''' </summary>
        Private Const SaltLength As Integer = 16
        Private Const IvLength As Integer = 16
        Private Const MacLength As Integer = 32
        ''' <summary>
        ''' PBKDF2 round count used by Rfc2898DeriveBytes; changing it derives different keys, so
        ''' blobs made before the change would no longer decode.
        ''' </summary>
        Private Const Iterations As Integer = 10000

        ''' <summary>
        ''' Two successive GetBytes(32) calls on one deriver return consecutive output, so the AES
        ''' key and MAC key differ; swapping their order would break existing blobs. A Nothing key
        ''' is derived as empty text.
        ''' </summary>
        Private Sub DeriveKeys(ByVal key As String, ByVal salt As Byte(), ByRef aesKey As Byte(), ByRef macKey As Byte())
            Using derive As New Global.System.Security.Cryptography.Rfc2898DeriveBytes(If(key, ""), salt, Iterations)
                aesKey = derive.GetBytes(32)
                macKey = derive.GetBytes(32)
            End Using
        End Sub

        ''' <summary>Encodes data with the key; Nothing gives Nothing.</summary>
        Public Function Encode(ByVal data As Byte(), ByVal key As String) As Byte()
            ' Nothing in gives Nothing out, while an empty array still encodes to one padded
            ' block, 80 bytes in all.
            If data Is Nothing Then Return Nothing
            Dim salt(SaltLength - 1) As Byte
            Dim aesKey As Byte() = Nothing
            Dim macKey As Byte() = Nothing
            ' A fresh random salt per call means the same data and key give different keys and
            ' output each time.
            Using rng As Global.System.Security.Cryptography.RandomNumberGenerator = Global.System.Security.Cryptography.RandomNumberGenerator.Create()
                rng.GetBytes(salt)
            End Using
            DeriveKeys(key, salt, aesKey, macKey)
            ' The 32-byte key selects AES-256, and GenerateIV draws a random IV that is stored
            ' after the salt.
            Using aes As Global.System.Security.Cryptography.Aes = Global.System.Security.Cryptography.Aes.Create()
                aes.Key = aesKey
                aes.GenerateIV()
                Dim cipher As Byte()
                Using encryptor As Global.System.Security.Cryptography.ICryptoTransform = aes.CreateEncryptor()
                    cipher = encryptor.TransformFinalBlock(data, 0, data.Length)
                End Using
                ' Size example: 20 bytes of data pad to 32 bytes of ciphertext under the default
                ' PKCS7 padding, giving 16 + 16 + 32 + 32 = 96 bytes.
                Dim result(SaltLength + IvLength + cipher.Length + MacLength - 1) As Byte
                Buffer.BlockCopy(salt, 0, result, 0, SaltLength)
                Buffer.BlockCopy(aes.IV, 0, result, SaltLength, IvLength)
                Buffer.BlockCopy(cipher, 0, result, SaltLength + IvLength, cipher.Length)
                ' The MAC covers salt, IV and ciphertext, everything except its own 32-byte tail,
                ' and is written into that tail.
                Using hmac As New Global.System.Security.Cryptography.HMACSHA256(macKey)
                    Dim mac As Byte() = hmac.ComputeHash(result, 0, result.Length - MacLength)
                    Buffer.BlockCopy(mac, 0, result, result.Length - MacLength, MacLength)
                End Using
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Gives back the data Encode was given with the same key. Data not made by Encode with
        ''' this key gives Nothing, and err tells why.
        ''' </summary>
        Public Function Decode(ByVal data As Byte(), ByVal key As String, ByRef err As Exception) As Byte()
            err = Nothing
            Try
                ' Any blob shorter than 80 bytes cannot hold salt, IV, one block and MAC.
                If data Is Nothing OrElse data.Length < SaltLength + IvLength + 16 + MacLength Then
                    Throw New Global.System.Security.Cryptography.CryptographicException("The data is too short to be encoded.")
                End If
                Dim salt(SaltLength - 1) As Byte
                Buffer.BlockCopy(data, 0, salt, 0, SaltLength)
                Dim aesKey As Byte() = Nothing
                Dim macKey As Byte() = Nothing
                DeriveKeys(key, salt, aesKey, macKey)
                Dim macOk As Boolean = True
                ' The MAC is recomputed with the key derived from the stored salt and compared
                ' over all 32 bytes, without stopping at the first difference.
                Using hmac As New Global.System.Security.Cryptography.HMACSHA256(macKey)
                    Dim mac As Byte() = hmac.ComputeHash(data, 0, data.Length - MacLength)
                    For i As Integer = 0 To MacLength - 1
                        If mac(i) <> data(data.Length - MacLength + i) Then macOk = False
                    Next
                End Using
                ' Decryption runs only once the MAC has matched, so a wrong key or altered bytes
                ' fail here rather than in the padding check.
                If Not macOk Then Throw New Global.System.Security.Cryptography.CryptographicException("Wrong key, or the data was not encoded with this codec.")
                Dim iv(IvLength - 1) As Byte
                Buffer.BlockCopy(data, SaltLength, iv, 0, IvLength)
                Using aes As Global.System.Security.Cryptography.Aes = Global.System.Security.Cryptography.Aes.Create()
                    aes.Key = aesKey
                    aes.IV = iv
                    Using decryptor As Global.System.Security.Cryptography.ICryptoTransform = aes.CreateDecryptor()
                        ' The ciphertext is whatever lies between the IV and the MAC, for example
                        ' 96 − 16 − 16 − 32 = 32 bytes.
                        Return decryptor.TransformFinalBlock(data, SaltLength + IvLength, data.Length - SaltLength - IvLength - MacLength)
                    End Using
                End Using
            Catch ex As Exception
                ' Every failure, including a padding error from decryption, is reported through
                ' err with Nothing as the result.
                err = ex
                Return Nothing
            End Try
        End Function

    End Module
End Namespace
