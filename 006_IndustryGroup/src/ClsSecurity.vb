Imports System.Security.Cryptography
Imports System.Text
Public Class ClsSecurity

    ''' <summary>
    ''' funEncryptTextFile and both funDecryptTextFile overloads derive their key and IV from this
    ''' value through funGetHashCode, so all three must see the same value for decryption to
    ''' succeed.
    ''' </summary>
    Private Const HASH_KEY As String = "<HASH_KEY>"
    ''' <summary>
    ''' SymmetricAlgorithm.Create with this name gives a Rijndael instance with default sizes of a
    ''' 32-byte key and a 16-byte IV, using CBC mode and PKCS7 padding.
    ''' </summary>
    Private Const ENCRYPT_ALGORITHM As String = "Rijndael"

    Private Shared ReadOnly TempFolder As String = My.Application.Info.DirectoryPath & "\temp"

    ''' <summary>
    ''' subDecrypt reads 32 pieces of PIECE_LEN bytes, which is TOTAL_LEN = 32 * 32 = 1024 bytes of
    ''' source.
    ''' </summary>
    Private Const TOTAL_LEN As Integer = 1024
    Private Const PIECE_LEN As Integer = 32


    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes of strSource with MD5 (16 bytes), SHA-1 (20), SHA-384
    ''' (48) and SHA-512 (64).
    ''' </summary>
    Public Shared Function funGetHashCode(ByVal strSource As String) As Byte()

        Dim bt As Byte()
        Dim Unicode As New UnicodeEncoding()
        Dim stra As Byte() = Unicode.GetBytes(strSource)
        Dim baValue As Byte()
        Dim stValue As Byte()
        Dim iPos As Integer
        Dim md5 As New MD5CryptoServiceProvider
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim sha384 As New SHA384Managed
        Dim sha512 As New SHA512Managed

        stValue = stra
        baValue = Nothing
        bt = Nothing
        iPos = 0

        bt = md5.ComputeHash(stValue)
        ' The first ReDim sizes baValue to the 16-byte MD5 digest. Each later block stores the old
        ' length in iPos, grows the array and copies the next digest after it, so the lengths go
        ' 16, 36, 84, 148.
        ReDim Preserve baValue(bt.Length - 1)
        For i As Integer = 0 To baValue.Length - 1
            baValue(iPos + i) = bt(i)
        Next

        bt = sha1.ComputeHash(stValue)
        iPos = baValue.Length
        ReDim Preserve baValue(baValue.Length + bt.Length - 1)
        For i As Integer = 0 To bt.Length - 1
            baValue(iPos + i) = bt(i)
        Next

        bt = sha384.ComputeHash(stValue)
        iPos = baValue.Length
        ReDim Preserve baValue(baValue.Length + bt.Length - 1)
        For i As Integer = 0 To bt.Length - 1
            baValue(iPos + i) = bt(i)
        Next

        bt = sha512.ComputeHash(stValue)
        iPos = baValue.Length
        ReDim Preserve baValue(baValue.Length + bt.Length - 1)
        For i As Integer = 0 To bt.Length - 1
            baValue(iPos + i) = bt(i)
        Next

        Return bt

    End Function


    ''' <summary>
    ''' Encrypting and decrypting binary files make the same call, because reversing the bytes and
    ''' XORing them with a fixed byte undoes itself when applied twice.
    ''' </summary>
    Public Shared Function funEncryptBinFile(ByVal SourceFile As String, ByVal TargetFile As String) As Boolean

        Return funReverseFile(SourceFile, TargetFile)

    End Function

    Public Shared Function funDecryptBinFile(ByVal SourceFile As String, ByVal TargetFile As String) As Boolean

        Return funReverseFile(SourceFile, TargetFile)

    End Function


    ''' <summary>
    ''' Reads the whole source into memory, encrypts it and overwrites TargetFile. The method
    ''' returns True or throws. Any failure is rethrown as a plain Exception that keeps only the
    ''' original message.
    ''' </summary>
    Public Shared Function funEncryptTextFile(ByVal SourceFile As String, ByVal TargetFile As String) As Boolean

        Dim blnRetVal As Boolean = False

        Try

            Dim MyAlg As SymmetricAlgorithm = SymmetricAlgorithm.Create(ENCRYPT_ALGORITHM)

            ' The key is the first Key.Length bytes of the hash, so the hash must hold at least 32
            ' bytes, or the loop throws IndexOutOfRangeException.
            Dim btHashKey As Byte() = funGetHashCode(HASH_KEY)
            Dim btaKeyIV As Byte()
            Dim intIndex As Integer

            ReDim btaKeyIV(MyAlg.Key.Length - 1)
            For intIndex = 0 To MyAlg.Key.Length - 1
                btaKeyIV(intIndex) = btHashKey(intIndex)
            Next
            MyAlg.Key = btaKeyIV

            ' The IV is the first IV.Length hash bytes in reverse order: with a 16-byte IV,
            ' btaKeyIV(0) = btHashKey(15) and btaKeyIV(15) = btHashKey(0). Both decrypt methods
            ' repeat this derivation.
            ReDim btaKeyIV(MyAlg.IV.Length - 1)
            For intIndex = 0 To MyAlg.IV.Length - 1
                btaKeyIV(intIndex) = btHashKey(MyAlg.IV.Length - intIndex - 1)
            Next
            MyAlg.IV = btaKeyIV

            Dim SourceFileToEncrypt As IO.FileStream = New IO.FileStream(SourceFile, IO.FileMode.Open, IO.FileAccess.Read)
            ' An empty file gives a zero-length buffer. FlushFinalBlock still writes one 16-byte
            ' padding block for it.
            Dim btaBuffer(CInt(SourceFileToEncrypt.Length - 1)) As Byte
            SourceFileToEncrypt.Read(btaBuffer, 0, CInt(SourceFileToEncrypt.Length))

            SourceFileToEncrypt.Flush()
            SourceFileToEncrypt.Close()
            SourceFileToEncrypt.Dispose()
            SourceFileToEncrypt = Nothing

            Dim EncryptedFileStream As IO.FileStream = New IO.FileStream(TargetFile, IO.FileMode.Create, IO.FileAccess.Write)
            EncryptedFileStream.SetLength(0)
            Dim cryptstream As CryptoStream = New CryptoStream(EncryptedFileStream, MyAlg.CreateEncryptor, CryptoStreamMode.Write)

            cryptstream.Write(btaBuffer, 0, btaBuffer.Length)
            cryptstream.FlushFinalBlock()
            cryptstream.Flush()
            cryptstream.Close()
            cryptstream.Dispose()
            cryptstream = Nothing

            MyAlg = Nothing

            EncryptedFileStream.Close()
            EncryptedFileStream.Dispose()
            EncryptedFileStream = Nothing

            GC.Collect()


            blnRetVal = True

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return blnRetVal

    End Function

    ''' <summary>
    ''' The text is converted to ASCII, so characters above 127 become '?' and do not round-trip.
    ''' The bytes are reversed and each is XORed with 100. Because 100 is below 128, the results
    ''' stay within 0..127 and survive GetString. Any exception, for example a Nothing argument,
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function funEncryptText(ByVal str As String) As String

        Dim strA As String
        Dim bt As Byte

        Try

            Dim ari As Byte() = New Byte(str.Length - 1) {}
            ari = (New ASCIIEncoding).GetBytes(str)
            Array.Reverse(ari)
            Dim i As Integer
            For i = 0 To ari.Length - 1
                bt = ari(i)
                bt = CByte(bt Xor 100)
                ari(i) = bt
            Next
            strA = (New ASCIIEncoding).GetString(ari)

        Catch ex As Exception
            strA = ""
        End Try

        Return strA

    End Function

    ''' <summary>
    ''' Applies the same transform to a copy, leaving buffer unchanged. Example: [65, 66] is
    ''' reversed to [66, 65] and XORed to [38, 37]. Applying it again gives [37, 38] and then [65,
    ''' 66].
    ''' </summary>
    Public Shared Function funEncryptBytes(ByVal buffer As Byte()) As Byte()

        Dim bt As Byte
        Dim ari As Byte() = New Byte(buffer.Length - 1) {}
        buffer.CopyTo(ari, 0)
        Array.Reverse(ari)
        Dim i As Integer
        For i = 0 To ari.Length - 1
            bt = ari(i)
            bt = CByte(bt Xor 100)
            ari(i) = bt
        Next

        Return ari

    End Function

    Public Shared Function funDecryptText(ByVal str As String) As String
        Return funEncryptText(str)
    End Function

    Public Shared Function funDecryptBytes(ByVal buffer As Byte()) As Byte()
        Return funEncryptBytes(buffer)
    End Function

    ''' <summary>
    ''' Decrypts EncryptedFile into a file with the same name inside TargetPath. The result is the
    ''' written file; the String returned is String.Empty.
    ''' </summary>
    Public Shared Function funDecryptTextFile(ByVal EncryptedFile As String, ByVal TargetPath As String) As String

        Dim MyAlg As SymmetricAlgorithm = SymmetricAlgorithm.Create(ENCRYPT_ALGORITHM)

        Dim btHashKey As Byte() = funGetHashCode(HASH_KEY)
        Dim btaKeyIV As Byte()
        Dim intIndex As Short
        Dim DecryptedTxt As String = String.Empty

        ReDim btaKeyIV(MyAlg.Key.Length - 1)
        For intIndex = 0 To CShort(MyAlg.Key.Length - 1)
            btaKeyIV(intIndex) = btHashKey(intIndex)
        Next
        MyAlg.Key = btaKeyIV

        ReDim btaKeyIV(MyAlg.IV.Length - 1)
        For intIndex = 0 To CShort(MyAlg.IV.Length - 1)
            btaKeyIV(intIndex) = btHashKey(MyAlg.IV.Length - intIndex - 1)
        Next
        MyAlg.IV = btaKeyIV

        Try
            Dim ft As IO.FileStream = New IO.FileStream(EncryptedFile, IO.FileMode.Open, IO.FileAccess.Read)

            Dim st As IO.FileStream = New IO.FileStream(TargetPath & "\" & IO.Path.GetFileName(EncryptedFile), IO.FileMode.Create, IO.FileAccess.Write)
            Dim cryptstream As CryptoStream = New CryptoStream(ft, MyAlg.CreateDecryptor, CryptoStreamMode.Read)

            Dim sw As IO.StreamWriter = New IO.StreamWriter(st)
            Dim sr As IO.StreamReader = New IO.StreamReader(cryptstream)

            Try
                ' A wrong key or IV, or damaged input, raises CryptographicException when the
                ' final block is read. It is rethrown without its message, and the outer handler
                ' then wraps it in a plain Exception.
                cryptstream.CopyTo(st)
            Catch exCG As System.Security.Cryptography.CryptographicException
                Throw New Security.Cryptography.CryptographicException
            Finally
                ' Closing sw also closes st, the target file, and closing sr closes the
                ' CryptoStream and ft.
                cryptstream.Close()
                sw.Close()
                sr.Close()
            End Try
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return DecryptedTxt

    End Function

    ''' <summary>
    ''' Decrypts FilePath in memory and returns the plaintext. StreamReader reads it as UTF-8 unless
    ''' a byte-order mark indicates another encoding.
    ''' </summary>
    Public Shared Function funDecryptTextFile(ByVal FilePath As String) As String

        Dim MyAlg As SymmetricAlgorithm = SymmetricAlgorithm.Create(ENCRYPT_ALGORITHM)

        Dim btHashKey As Byte() = funGetHashCode(HASH_KEY)
        Dim btaKeyIV As Byte()
        Dim intIndex As Short
        Dim DecryptedTxt As String = String.Empty

        ReDim btaKeyIV(MyAlg.Key.Length - 1)
        For intIndex = 0 To CShort(MyAlg.Key.Length - 1)
            btaKeyIV(intIndex) = btHashKey(intIndex)
        Next
        MyAlg.Key = btaKeyIV

        ReDim btaKeyIV(MyAlg.IV.Length - 1)
        For intIndex = 0 To CShort(MyAlg.IV.Length - 1)
            btaKeyIV(intIndex) = btHashKey(MyAlg.IV.Length - intIndex - 1)
        Next
        MyAlg.IV = btaKeyIV

        Try
            Dim ft As IO.FileStream = New IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.Read)

            Dim cryptstream As CryptoStream = New CryptoStream(ft, MyAlg.CreateDecryptor, CryptoStreamMode.Read)

            Dim sr As IO.StreamReader = New IO.StreamReader(cryptstream)

            Try
                DecryptedTxt = sr.ReadToEnd
            Catch exCG As System.Security.Cryptography.CryptographicException
                Throw New Security.Cryptography.CryptographicException
            Finally
                ' Each close has its own handler, so an error closing the CryptoStream, such as a
                ' bad final block, does not stop the reader from being closed or replace the
                ' exception already in flight.
                Try
                    cryptstream.Close()
                Catch

                End Try

                Try
                    sr.Close()
                Catch

                End Try

            End Try
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return DecryptedTxt

    End Function


    ''' <summary>
    ''' Reverses the whole file and XORs each byte with 100, then writes the same number of bytes to
    ''' strTargetFile, creating or overwriting it. A missing source is raised as an exception inside
    ''' the Try, so it returns False like any other error.
    ''' </summary>
    Private Shared Function funReverseFile(ByVal strSourceFile As String, ByVal strTargetFile As String) As Boolean

        Dim bt As Byte
        Dim ari As Byte()

        Try

            If Not IO.File.Exists(strSourceFile) Then
                Throw New Exception("فایل موجود نیست: " & strSourceFile)
            End If

            Dim fs As New IO.FileStream(strSourceFile, IO.FileMode.Open, IO.FileAccess.Read)
            Dim fsTarget As New IO.FileStream(strTargetFile, IO.FileMode.Create)

            ReDim ari(CInt(fs.Length - 1))
            fs.Read(ari, 0, CInt(fs.Length))

            Array.Reverse(ari)

            For i As Integer = 0 To ari.Length - 1
                bt = ari(i)
                bt = CByte(bt Xor 100)
                ari(i) = bt
            Next

            fs.Position = 0
            fsTarget.Write(ari, 0, CInt(fs.Length))

            fs.Close()
            fsTarget.Close()

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Fills target(0..31) from 32 consecutive 32-byte pieces of source. The first byte of piece i
    ''' is an index into that piece, and target(i) takes the byte at that index. source needs at
    ''' least 1024 bytes and target at least 32.
    ''' </summary>
    Public Shared Sub subDecrypt(ByRef source() As Byte, ByRef target() As Byte)

        Dim pieces As Integer
        Dim buffer(PIECE_LEN - 1) As Byte
        Dim i As Integer

        For i = 0 To PIECE_LEN - 1
            target(i) = 0
        Next

        pieces = PIECE_LEN

        For i = 0 To pieces - 1

            Dim j As Integer

            For j = 0 To PIECE_LEN - 1
                buffer(j) = source((i * pieces) + j)
            Next

            Dim len As Integer

            len = buffer(0)

            ' An index above PIECE_LEN marks the slot with 13, and an index from 0 to 31 selects a
            ' byte of the piece. Example: for piece 2 (source bytes 64..95) with source(64) = 5,
            ' target(2) = source(69); with source(64) = 40, target(2) = 13.
            If len > PIECE_LEN Then
                target(i) = 13
            Else
                target(i) = buffer(len)
            End If

        Next

        ' Every 13, whether it is a marker or a byte actually read, becomes PIECE_LEN (32) in this
        ' final pass.
        For k As Integer = 0 To PIECE_LEN - 1
            If target(k) = 13 Then
                target(k) = PIECE_LEN
            End If
        Next

    End Sub

End Class
