' Reads a whole file into a byte array, or returns Nothing on any failure, and computes a file's
' MD5 hash as an uppercase hex string. When hashing fails, the result is an "error: " message
' instead of a hash.
Imports System.IO
Imports System.Security.Cryptography


Public Class FileHandler
    Shared Function ReadFile(ByVal FilePath As String) As Byte()
        Try
            Dim objFile As System.IO.FileStream = System.IO.File.Open(FilePath, FileMode.Open, _
                                           FileAccess.Read)
            Dim lngLen As Long = objFile.Length
            ' The upper bound is length minus one, so the array holds exactly lngLen bytes, and an
            ' empty file gives an empty array. A file longer than Integer range makes CInt throw,
            ' which returns Nothing.
            Dim bytValue(CInt(lngLen - 1)) As Byte
            objFile.Read(bytValue, 0, CInt(lngLen))
            objFile.Close()
            Return bytValue
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetCheckSum(ByVal AFileName As String) As String
        Dim Stream As FileStream = Nothing
        Dim hash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        Dim Hashdata As Byte()
        Dim str As String = ""
        Try
            Stream = System.IO.File.Open(AFileName, FileMode.Open, FileAccess.Read)
            Hashdata = hash.ComputeHash(Stream)
            For Each bt As Byte In Hashdata
                ' Pads single-digit values so that each byte gives two characters: 10 becomes "0A"
                ' rather than "A", and 16 bytes give 32 characters.
                If bt < 16 Then
                    str &= "0" & bt.ToString("X")
                Else
                    str &= bt.ToString("X")
                End If
            Next bt
            If Not Stream Is Nothing Then Stream.Close()
        Catch ex As Exception
            ' Callers can tell this failure from a hash by the "error: " prefix.
            Return "error: " & ex.Message
        End Try
        Return str
    End Function

End Class
