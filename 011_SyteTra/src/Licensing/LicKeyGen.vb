Namespace Licensing
Public Class LicKeyGen
    ''' <summary>
    ''' The 32 symbols, each standing for one 5-bit value by its index.
    ''' </summary>
    Private Shared ABCKeys() As Char = {"Q", "R", "V", "W", "X", "Y", "Z", "G", "H", "I", "J", "2", "3", "4", "8", "9", "A", "B", "C", "D", "E", "F", "K", "5", "6", "7", "L", "M", "P", "S", "T", "U"}

    ''' <summary>
    ''' Each group of 5 bytes is transposed into 8 five-bit values, where bit D of byte B becomes
    ''' bit B of value D. Each value then picks one symbol, so 5 bytes give 8 characters.
    ''' </summary>
    Public Shared Function GetLicKey(ByVal ByteKey As Byte()) As String
        Dim S As String = ""

        ' The loop runs up to Length itself. Missing bytes read as zero, and a length that is a
        ' multiple of five gets an extra all-zero group of eight characters.
        For A As Integer = 0 To ByteKey.Length Step 5
            Dim C5() As Byte = New Byte(7) {}

            For B As Integer = 0 To 4
                Dim I As Byte = 0
                If A + B < ByteKey.Length Then
                    I = ByteKey(A + B)
                End If

                For D As Integer = 0 To 7

                    If (I And Math.Pow(2, D)) Then
                        C5(D) = C5(D) Or Math.Pow(2, B)
                    End If
                Next
            Next

            For Each B As Byte In C5
                S &= CStr(ABCKeys(B))
            Next
        Next
        Return S
    End Function

    ''' <summary>
    ''' Inverse of GetLicKey. Each run of 8 characters rebuilds 5 bytes, and a partial last run
    ''' still yields 5 bytes. An empty string gives an empty array.
    ''' </summary>
    Public Shared Function GetByteKey(ByVal LicKey As String) As Byte()

        Dim BA As New ArrayList

        For A As Integer = 0 To LicKey.Length - 1 Step 8
            Dim bytes(7) As Byte '8 Chars
            Dim bytes2(4) As Byte '5 Byte

            For B As Integer = 0 To 7
                Dim C As Char = "0"
                ' A character not in the table keeps 255, so it sets all five bits as if it were
                ' value 31.
                Dim I As Byte = 255

                If A + B < LicKey.Length Then
                    C = LicKey.Chars(A + B)
                    For D As Integer = 0 To ABCKeys.Length - 1
                        If ABCKeys(D) = C Then
                            I = D
                            Exit For
                        End If
                    Next

                    For D As Integer = 0 To 4
                        If (I And Math.Pow(2, D)) Then
                            bytes2(D) = bytes2(D) Or Math.Pow(2, B)
                        End If
                    Next

                End If


            Next

            ' Five bytes are added per character group, so the result length is always a multiple
            ' of five.
            For Each B As Integer In bytes2
                BA.Add(CType(B, Byte))
            Next

        Next

        Return CType(BA.ToArray(GetType(Byte)), Byte())
    End Function


End Class
End Namespace
