Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Mail

Namespace BeanSerializer

Public Class CCryptoControl
    ''' <summary>
    ''' The same IV is used for every encrypt and decrypt call here, so files can only be read back
    ''' with this constant. Its 16 ASCII characters give 16 bytes, which already matches the 128-bit
    ''' block of RijndaelManaged, so ResizeKey leaves it unchanged.
    ''' </summary>
    Public Const IV As String = "ABCDEFGH12345678"

    ''' <summary>
    ''' Takes the key as ASCII bytes, where any non-ASCII character becomes a question mark. A
    ''' 16-character key from KeyControl.GetCryptoKey gives 16 bytes, which ResizeKey then pads with
    ''' zeros to the 32-byte default key length.
    ''' </summary>
    Public Overloads Shared Sub EncryptData(ByRef inStream As MemoryStream, ByVal outName As String, ByVal sKEY As String)
        'keys must be convert to byte array of 8 bit sets
        Dim inputKey As Byte() = System.Text.Encoding.ASCII.GetBytes(sKEY)
        EncryptData(inStream, outName, inputKey)
    End Sub

    ''' <summary>
    ''' Reads the input with one Read into a buffer sized to the stream's full Length, starting at
    ''' its current Position, so the caller rewinds to 0 first. OpenOrCreate followed by
    ''' SetLength(0) empties any existing file before writing.
    ''' </summary>
    Public Overloads Shared Sub EncryptDataOld(ByRef inStream As MemoryStream, ByVal outName As String, ByVal rijnKey As Byte())
        Dim IVKey As Byte() = Encoding.ASCII.GetBytes(IV)
        Dim fout As FileStream = Nothing
        Dim encStream As CryptoStream = Nothing
        Dim rm As SymmetricAlgorithm = Nothing
        Dim bin(CInt(inStream.Length - 1)) As Byte
        Try
            fout = New FileStream(outName, FileMode.OpenOrCreate, FileAccess.Write)
            fout.SetLength(0)

            inStream.Read(bin, 0, bin.Length)

            rm = New RijndaelManaged

            ResizeKey(rijnKey, rm.Key.Length)
            ResizeKey(IVKey, rm.IV.Length)
            encStream = New CryptoStream(fout, rm.CreateEncryptor(rijnKey, IVKey), CryptoStreamMode.Write)
            encStream.Write(bin, 0, bin.Length)
            ' Closing the CryptoStream writes the final padded block; the ciphertext is incomplete
            ' until this runs.
            encStream.Close()
            encStream.Clear()
        Catch e As Exception
            Throw
        Finally
            Try
                ' Zeroes the plaintext copy whether encryption succeeded or threw.
                Array.Clear(bin, 0, bin.Length)
            Catch e As Exception
            Finally
                bin = Nothing
            End Try
            Try
                If Not rm Is Nothing Then
                    rm.Clear()
                End If
            Catch e As Exception
            Finally
                rm = Nothing
            End Try

            Try
                If Not encStream Is Nothing Then
                    encStream.Close()
                End If
            Catch e As Exception
            Finally
                encStream = Nothing
            End Try

            Try
                If Not fout Is Nothing Then
                    fout.Close()
                End If
            Catch e As Exception
            Finally
                fout = Nothing
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Streams inStream from its current Position in 1024-byte chunks until Read returns 0, so the
    ''' input is not limited to one buffer. With the default PKCS7 padding the file holds 16 * (n \
    ''' 16 + 1) bytes for n input bytes: 1000 bytes give 1008, 1024 give 1040, and an empty stream
    ''' still gives 16.
    ''' </summary>
    Public Overloads Shared Sub EncryptData(ByRef inStream As MemoryStream, ByVal outName As String, ByVal rijnKey As Byte())
        Dim IVKey As Byte() = Encoding.ASCII.GetBytes(IV)
        Dim fout As FileStream = Nothing
        Dim encStream As CryptoStream = Nothing
        Dim rm As SymmetricAlgorithm = Nothing
        Dim bin(1023) As Byte
        Try
            rm = New RijndaelManaged
            Dim len As Integer

            ' ReDim Preserve inside ResizeKey allocates a new array, so only this method's local
            ' references change and the caller's key array keeps its length.
            ResizeKey(rijnKey, rm.Key.Length)
            ResizeKey(IVKey, rm.IV.Length)
            fout = New FileStream(outName, FileMode.Create, FileAccess.Write)
            encStream = New CryptoStream(fout, rm.CreateEncryptor(rijnKey, IVKey), CryptoStreamMode.Write)
            len = inStream.Read(bin, 0, 1024)
            While len > 0
                encStream.Write(bin, 0, len)
                len = inStream.Read(bin, 0, 1024)
            End While
            ' Close flushes the last padded block and also closes the underlying fout.
            encStream.Close()
            encStream.Clear()
            encStream = Nothing
        Catch e As Exception
            Throw
        Finally
            Try
                If Not bin Is Nothing Then
                    Array.Clear(bin, 0, 1024)
                End If
            Catch e As Exception
            Finally
                bin = Nothing
            End Try
            Try
                If Not rm Is Nothing Then
                    rm.Clear()
                End If
            Catch e As Exception
            Finally
                rm = Nothing
            End Try

            Try
                If Not fout Is Nothing Then
                    fout.Close()
                End If
            Catch e As Exception
            Finally
                fout = Nothing
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Hands back an open encrypting stream over a newly created or truncated file; the caller
    ''' writes plaintext to it and must Close it to emit the final block and release the file. A
    ''' failure in key setup or file creation is caught and returns Nothing instead of throwing.
    ''' </summary>
    Public Shared Function GetEncryptedStream(ByVal outName As String, ByVal rijnKey As Byte()) As Stream
        Dim IVKey As Byte() = Encoding.ASCII.GetBytes(IV)
        Dim rm As SymmetricAlgorithm
        Dim fout As FileStream
        Dim encStream As CryptoStream
        Try
            rm = New RijndaelManaged

            ResizeKey(rijnKey, rm.Key.Length)
            ResizeKey(IVKey, rm.IV.Length)
            fout = New FileStream(outName, FileMode.Create, FileAccess.Write)
            encStream = New CryptoStream(fout, rm.CreateEncryptor(rijnKey, IVKey), CryptoStreamMode.Write)
            Return encStream
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts the key exactly as the string EncryptData overload does, so the same string
    ''' decrypts what it encrypted.
    ''' </summary>
    Public Overloads Shared Sub DecryptFile(ByRef outStream As MemoryStream, ByVal inName As String, ByVal sKEY As String)
        'keys must be convert to byte array of 8 bit sets
        Dim inputKey As Byte() = System.Text.Encoding.ASCII.GetBytes(sKEY)
        DecryptFile(outStream, inName, inputKey)
    End Sub
    ''' <summary>
    ''' Decrypts through a StreamReader and a StreamWriter, so the plaintext is handled as text and
    ''' rewritten into outStream as UTF-8 rather than copied byte for byte. A missing file throws
    ''' from the FileStream constructor before the Try; errors inside the Try are rethrown after
    ''' cleanup.
    ''' </summary>
    Public Overloads Shared Sub DecryptFile(ByRef outStream As MemoryStream, ByVal inName As String, ByVal rijnKey As Byte())
        Dim IVKey As Byte() = Encoding.ASCII.GetBytes(IV)
        Dim fin As FileStream = New FileStream(inName, FileMode.Open, FileAccess.Read)
        Dim rm As SymmetricAlgorithm = New RijndaelManaged()

        ' create output stream:       
        Dim deStream As CryptoStream = Nothing
        Dim sr As StreamWriter = Nothing
        Try
            ResizeKey(rijnKey, rm.Key.Length)
            ResizeKey(IVKey, rm.IV.Length)

            ' create CryptoStream:
            deStream = New CryptoStream(fin, rm.CreateDecryptor(rijnKey, IVKey), CryptoStreamMode.Read)
            ' read out the decrypted file:
            sr = New StreamWriter(outStream)
            Dim sr2 As StreamReader = New StreamReader(deStream)
            sr.Write(sr2.ReadToEnd)
            ' sr is only flushed, never closed, because closing a StreamWriter would also close
            ' outStream, which the caller still needs.
            sr.Flush()

            deStream.Close()
            deStream.Clear()
            deStream = Nothing
            ' Rewinds so the caller reads the decrypted text from the start.
            outStream.Position = 0
        Catch e As Exception
            Throw
        Finally
            Try
                If Not rm Is Nothing Then
                    rm.Clear()
                End If
            Catch e As Exception
            Finally
                rm = Nothing
            End Try

            Try
                If Not deStream Is Nothing Then
                    deStream.Close()
                End If
            Catch e As Exception
            Finally
                deStream = Nothing
            End Try

            Try
                If Not fin Is Nothing Then
                    fin.Close()
                End If
            Catch e As Exception
            Finally
                fin = Nothing
            End Try
            fin = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns a decrypting stream that the caller reads and must Close, which also closes the
    ''' file. As in DecryptFile, a missing file throws before the Try, while key setup errors return
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetDecryptedStream(ByVal inName As String, ByVal rijnKey As Byte()) As CryptoStream
        ' create a file stream to read the encrypted file back.
        Dim IVKey As Byte() = Encoding.ASCII.GetBytes(IV)

        Dim fin As FileStream = New FileStream(inName, FileMode.Open, FileAccess.Read)
        Dim rm As SymmetricAlgorithm = New RijndaelManaged()
        Dim deStream As CryptoStream
        Try
            ResizeKey(rijnKey, rm.Key.Length)
            ResizeKey(IVKey, rm.IV.Length)
            deStream = New CryptoStream(fin, rm.CreateDecryptor(rijnKey, IVKey), CryptoStreamMode.Read)
            Return deStream
        Catch e As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fits a key or IV to the algorithm's size: a shorter array is padded with zero bytes, a
    ''' longer one is cut. For example, 16 bytes with keySize 32 keep bytes 0 to 15 and gain 16
    ''' zeros; 40 bytes lose their last 8. ByRef makes the caller's variable point at the new array.
    ''' </summary>
    Private Shared Sub ResizeKey(ByRef sourceArray As Byte(), ByVal keySize As Integer)
        ReDim Preserve sourceArray(keySize - 1)
    End Sub
End Class
End Namespace
