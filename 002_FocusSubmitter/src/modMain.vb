Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports ADODB
Imports Microsoft.VisualBasic.FileIO

Module modMain

    ''' <summary>
    ''' Passphrase handed to Encrypt and Decrypt; changing it means values already stored in the INI
    ''' file no longer decrypt to their original text.
    ''' </summary>
    Public encText = "ENCRYPTION_PASSPHRASE_PLACEHOLDER"
    Public DrName As String = "Dr. Smith"
    Public mCoCode As String = ""
    Public mBrCode As String = ""
    Public mBrName As String = ""
    Public mYear As String = ""
    Public KeyPass As String = ""
    Public EmployeeID As String = ""
    Public EmployeeName As String = ""

    ''' <summary>
    ''' Derives a 32-byte key (keySize 256 divided by 8) from the passphrase with
    ''' PasswordDeriveBytes and the fixed salt. It then encrypts the UTF-8 bytes with Rijndael in
    ''' CBC mode under the fixed 16-byte IV and returns Base64. Since salt and IV are constants,
    ''' equal inputs always give equal output. With the default PKCS7 padding, a 5-byte text fills
    ''' one 16-byte block and becomes 24 Base64 characters.
    ''' </summary>
    Public Function Encrypt(plainText As String, _
                         ByVal passPhrase As String) As String
        Dim saltValue As String = "packmyboxwithfivedozenliquorjugs"
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        Dim plainTextBytes = Encoding.UTF8.GetBytes(plainText)
        Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes = password.GetBytes(keySize \ 8)
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        Dim encryptor As ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        Dim memoryStream As New MemoryStream()
        Dim cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock writes the padded last block; calling ToArray before it would leave that
        ' block out of the result.
        cryptoStream.FlushFinalBlock()
        Dim cipherTextBytes = memoryStream.ToArray()
        memoryStream.Close()
        cryptoStream.Close()
        Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)
        Return cipherText
    End Function

    ''' <summary>
    ''' Reverses Encrypt, using the same salt, IV, iteration count and key size; these must match
    ''' Encrypt's values or the text will not come back. The output buffer is sized to the
    ''' ciphertext, which padding makes at least as long as the plaintext, and only the byte count
    ''' that Read reports is decoded.
    ''' </summary>
    Public Function Decrypt(cipherText As String, _
                         ByVal passPhrase As String) As String
        ' Any failure, such as input that is not valid Base64, shows the error and then the End
        ' statement terminates the whole application instead of returning.
        On Error GoTo ErrorHandler
        Dim saltValue As String = "packmyboxwithfivedozenliquorjugs"
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 2
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256

        Dim initVectorBytes As Byte()
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        Dim cipherTextBytes As Byte()
        cipherTextBytes = Convert.FromBase64String(cipherText)
        Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte()
        keyBytes = password.GetBytes(keySize \ 8)
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        Dim decryptor As ICryptoTransform
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream(cipherTextBytes)
        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
        Dim plainTextBytes As Byte()
        ReDim plainTextBytes(cipherTextBytes.Length - 1)
        Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memoryStream.Close()
        cryptoStream.Close()
        Dim plainText As String
        plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
        Return plainText
ErrorHandler:
        MsgBox(Err.Description, MsgBoxStyle.Information, DrName)
        End
    End Function

    ''' <summary>
    ''' Repeating-key XOR: buffer character n is XORed with key character ((n-1) mod key length)+1,
    ''' so a 3-character key is reused from position 4. Applying the function twice with the same
    ''' key restores the text. An empty key or empty buffer returns Nothing, because Crypt is never
    ''' assigned.
    ''' </summary>
    Public Function Crypt(ByVal buffer As String, ByVal key As String) As String
        Dim pos As Integer, pw_len As Integer, pw_pos As Integer
        pw_len = Len(key)
        If pw_len = 0 Then Exit Function
        For pos = 1 To Len(buffer)
            pw_pos = pw_pos + 1
            If pw_pos > pw_len Then pw_pos = 1
            Crypt = Crypt & Chr(Asc(Mid$(buffer, pos, 1)) Xor _
            Asc(Mid$(key, pw_pos, 1)))
        Next pos
    End Function

    ''' <summary>
    ''' Appends one line, made of the current time, a space-colon and the message, to
    ''' SubmitterLog.log or to the given name in the working directory. It returns False instead of
    ''' throwing when the write fails.
    ''' </summary>
    Public Function WriteLog(ByVal strLog As String, Optional ByVal fName As String = "") As Boolean
        Try
            '' Create the log file if it does not exist
            Dim strFileName As String

            If fName = "" Then
                strFileName = "SubmitterLog.log"
            Else
                strFileName = fName
            End If

            If Not File.Exists(Environment.CurrentDirectory & "\" & strFileName) Then File.WriteAllText(Environment.CurrentDirectory & "\" & strFileName, "")

            Using w As StreamWriter = File.AppendText(Environment.CurrentDirectory & "\" & strFileName)
                w.WriteLine([Now] & " :" & strLog)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces fileName entirely with text and returns True; on any error it logs the error text
    ''' to the default log and returns False.
    ''' </summary>
    Public Function writeFile(ByVal text As String, ByVal fileName As String)
        On Error GoTo ErrorHandler
        If IO.File.Exists(fileName) Then
            IO.File.Delete(fileName)
        End If
        IO.File.WriteAllText(fileName, text)
        Return True
ErrorHandler:
        WriteLog(Err.Description)
        Return False
    End Function

End Module
