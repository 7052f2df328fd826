Imports System.Runtime.InteropServices

Namespace EpubValidation
Partial Friend NotInheritable Class LicenseStorage

    ''' <summary>
    ''' Encrypts (True) or decrypts (False) the data for the current user through Crypt32. Both
    ''' native buffers are released whatever happens; a failed call, or a system without Crypt32,
    ''' throws, which IsActivated reads as not activated.
    ''' </summary>
    Private Shared Function ProtectOrUnprotect(ByVal data As Byte(), ByVal encrypt As Boolean) As Byte()
        Dim input As New DataBlob With {.Length = data.Length, .Pointer = Marshal.AllocHGlobal(data.Length)}
        Dim output As New DataBlob()
        Dim description As IntPtr = IntPtr.Zero

        Try
            Marshal.Copy(data, 0, input.Pointer, data.Length)
            Dim succeeded As Boolean = If(encrypt,
                ProtectData(input, Nothing, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, ScopeCurrentUser, output),
                UnprotectData(input, description, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, ScopeCurrentUser, output))
            If Not succeeded Then
                Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
            End If

            Dim result(output.Length - 1) As Byte
            Marshal.Copy(output.Pointer, result, 0, output.Length)
            Return result
        Finally
            Marshal.FreeHGlobal(input.Pointer)
            If description <> IntPtr.Zero Then LocalFree(description)
            If output.Pointer <> IntPtr.Zero Then LocalFree(output.Pointer)
        End Try
    End Function

End Class
End Namespace
