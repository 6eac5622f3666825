Imports IBM.Data.DB2.iSeries
Namespace API.LordeVanAPI

    Public Class Bridge
        Public Property Token As String
        Public Property ConnectedUser As String

        Public Sub CreateBridge(server As Iseries.Server)

            Dim user As String = server.Userid

            ' Draws an 18-character string of mixed-case letters and digits, since upper keeps its
            ' default of False.
            Dim qqq As String = GenerateRandomString(18)
            MsgBox(qqq)


        End Sub

        Public Sub BurnBridge(server As Iseries.Server)

        End Sub

        ' Function that creates a string of random characters.
        Private Function GenerateRandomString(ByRef lenStr As Integer, Optional ByVal upper As Boolean = False) As String
            ' The pool holds 62 characters: 26 lower-case letters, 26 upper-case letters and 10
            ' digits.
            Dim chars() As Char = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789".ToCharArray
            Dim str As New System.Text.StringBuilder
            Dim random As New System.Security.Cryptography.RNGCryptoServiceProvider
            ' Each pass reads 4 random bytes as an unsigned 32-bit number and reduces it modulo 62
            ' to pick an index, so a value of 125 gives 125 Mod 62 = 1, which picks 'b'.
            Dim buffer(3) As Byte

            ' The body runs before the test, so lenStr must be at least 1 for the length to reach
            ' it.
            Do
                random.GetBytes(buffer)
                str.Append(chars(CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(chars.Length))))
            Loop Until str.Length = lenStr
            random.Dispose()

            ' When upper is True, every letter is folded to upper case after generation.
            If upper Then Return str.ToString.ToUpper Else Return str.ToString
        End Function

    End Class

End Namespace
