Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.InteropServices
Imports App.Strings

Namespace EpubValidation
Partial Friend NotInheritable Class LicenseStorage

    ''' <summary>
    ''' Laid out like the native DATA_BLOB, with the byte count first and the pointer second, in the
    ''' field order the Crypt32 calls expect.
    ''' </summary>
    Private Structure DataBlob
        Public Length As Integer
        Public Pointer As IntPtr
    End Structure

    Public Const TimeoutMs As Integer = 15000
    Private Const ActivatedPayload As String = "EVC-PRO|2|ACTIVATED"
    Private Const ScopeCurrentUser As Integer = 1

    <DllImport("Crypt32.dll", EntryPoint:="CryptProtectData", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function ProtectData(ByRef DataIn As DataBlob, ByVal OptionalEntropy As String, ByVal Reserved As IntPtr, ByVal PromptStruct As IntPtr, ByVal AdditionalEntropy As IntPtr, ByVal DataProtectionScope As Integer, ByRef DataOut As DataBlob) As Boolean
    End Function

    <DllImport("Crypt32.dll", EntryPoint:="CryptUnprotectData", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function UnprotectData(ByRef DataIn As DataBlob, ByRef OptionalEntropy As IntPtr, ByVal Reserved As IntPtr, ByVal PromptStruct As IntPtr, ByVal AdditionalEntropy As IntPtr, ByVal DataProtectionScope As Integer, ByRef DataOut As DataBlob) As Boolean
    End Function

    <DllImport("Kernel32.dll", EntryPoint:="LocalFree", ExactSpelling:=True)>
    Private Shared Function LocalFree(ByVal HLocal As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The hex digest is split across several string table entries, which TryActivate joins in
    ''' order. Only the SHA-256 digest of the code is held, never the code itself.
    ''' </summary>
    Private Shared ReadOnly ExpectedHashParts As String() = {StringTable.GetString604(), StringTable.GetString605(), StringTable.GetString606(), StringTable.GetString607()}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports activated only when the license file exists, is non-empty, decrypts, and its UTF-8
    ''' text exactly equals the marker TryActivate writes. Any exception counts as not activated.
    ''' </summary>
    Public Shared Function IsActivated() As Boolean
        Try
            Dim filePath As String = GetLicensePath()

            If Not File.Exists(filePath) Then
                Return False
            End If

            Dim storedFile As Byte() = File.ReadAllBytes(filePath)
            If storedFile.Length = 0 Then
                Return False
            End If

            Dim decrypted As Byte() = Decrypt(storedFile)

            Return String.Equals(Encoding.UTF8.GetString(decrypted), StringTable.GetString608(), StringComparison.Ordinal)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs in a fixed order: normalize, reject empty input, compare hashes, then write the
    ''' encrypted marker. message always ends up set, either to a success text or to the reason for
    ''' failure.
    ''' </summary>
    Public Shared Function TryActivate(ByVal inputText As String, ByRef message As String) As Boolean
        message = String.Empty

        ' Only A–Z and 0–9 survive after uppercasing, so separators and spaces don't affect the
        ' hash; for example, "ab-12 cd" becomes "AB12CD".
        Dim normalizedCode As String = NormalizeInput(inputText)

        If String.IsNullOrWhiteSpace(normalizedCode) Then
            message = StringTable.GetString609()

            Return False
        End If

        Dim actualHash As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(normalizedCode))
        Dim expectedHash As Byte() = FromHex(String.Concat(ExpectedHashParts))

        ' The length check covers the case where FromHex returned an empty array. The byte-wise
        ' Xor then compares the digests without exiting at the first differing byte.
        If actualHash.Length <> expectedHash.Length OrElse actualHash.Zip(expectedHash, Function(a, b) a Xor b).Aggregate(0, Function(acc, x) acc Or x) <> 0 Then
            message = StringTable.GetString610()

            Return False
        End If

        Try
            ' The file holds the same marker that IsActivated compares against, encrypted, and
            ' never the entered code.
            Dim encryptedPayload As Byte() = Encrypt(Encoding.UTF8.GetBytes(StringTable.GetString608()))

            Dim filePath As String = GetLicensePath()
            Dim directoryPath As String = Path.GetDirectoryName(filePath)

            If Not String.IsNullOrWhiteSpace(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            File.WriteAllBytes(filePath, encryptedPayload)
            message = StringTable.GetString611()

            Return True
        Catch ex As Exception
            ' Write errors are reported with the exception text appended on a new line, and no
            ' activation is recorded.
            message = StringTable.GetString612() & Environment.NewLine & ex.Message
            Return False
        End Try
    End Function

    Public Shared Function GetLicensePath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), StringTable.H(), StringTable.GetString613())
    End Function

    ''' <summary>
    ''' Re-reads and decrypts the file on every call; nothing is cached.
    ''' </summary>
    Public Shared Function GetStatusText() As String
        If IsActivated() Then
            Return StringTable.GetString614()
        End If

        Return StringTable.GetString615()
    End Function

    Private Shared Function NormalizeInput(ByVal value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        Dim builder As New StringBuilder(value.Length)
        Dim upperValue As String = value.ToUpperInvariant()

        For Each ch As Char In upperValue
            ' The ChrW bounds are ASCII 'A'–'Z' and '0'–'9', so accented and other Unicode letters
            ' are dropped even after ToUpperInvariant.
            If (ch >= ChrW(65) AndAlso ch <= ChrW(90)) OrElse (ch >= ChrW(48) AndAlso ch <= ChrW(57)) Then
                builder.Append(ch)
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Reads two hex digits per byte; for example, "0aFF" gives {10, 255}. Blank or odd-length
    ''' input returns an empty array.
    ''' </summary>
    Private Shared Function FromHex(ByVal value As String) As Byte()
        If String.IsNullOrWhiteSpace(value) OrElse (value.Length Mod 2) <> 0 Then
            Return Array.Empty(Of Byte)()
        End If

        Dim bytes(value.Length \ 2 - 1) As Byte

        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(value.Substring(i * 2, 2), 16)
        Next

        Return bytes
    End Function

    ''' <summary>
    ''' Both directions go through ProtectOrUnprotect, where the flag chooses encryption (True) or
    ''' decryption (False).
    ''' </summary>
    Private Shared Function Encrypt(ByVal data As Byte()) As Byte()
        Return ProtectOrUnprotect(data, True)
    End Function

    Private Shared Function Decrypt(ByVal data As Byte()) As Byte()
        Return ProtectOrUnprotect(data, False)
    End Function

End Class
End Namespace
