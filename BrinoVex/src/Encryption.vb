''' <summary>
''' Encrypt multiplies each character code by the summed key character codes, 511, and appends the
''' hex; Decrypt divides four-digit hex chunks by 511.
''' </summary>
Module Encryption
    Public Function Encrypt(ByVal sPassword As String) As String

        Dim hexBit As Char
        Dim hexConversion As Integer
        Dim Pw As String
        Dim StakeKey As String
        Dim x As Integer, y As Integer
        StakeKey = "Pwera"
        Pw = ""
        For x = 1 To Len(sPassword)
            hexBit = Mid(sPassword, x, 1)
            hexConversion = 0
            ' For "A" (65), the five key products add to 33215, hex 81BF.
            For y = 1 To Len(StakeKey)
                hexConversion = hexConversion + (Asc(Mid(StakeKey, y, 1)) * Asc(hexBit))
            Next y
            Pw = Pw & Hex(hexConversion)
        Next x
        Encrypt = Pw
    End Function

    Function Decrypt(ByVal sPassword As String) As String
        Dim sBuffer As String = ""
        Dim sKey As String
        Dim lVal As Long
        Dim lNewVal As Long

        Dim lInt_A As Integer

        ' A malformed chunk ends decoding, returning the characters recovered so far.
        Try
            sKey = "Pwera"
            sPassword &= ""
            sPassword = sPassword.Trim()
            ' Assumes four hex digits per character, as Encrypt yields for codes 9 through 128.
            For lInt_A = 1 To Len(sPassword) Step 4
                lVal = CLng("&H" & Mid$(sPassword, lInt_A, 4))
                lNewVal = lVal
                lVal = lVal / 511
                sBuffer &= Chr(lVal)

            Next lInt_A
        Catch ex As Exception

        End Try
        Return sBuffer
    End Function
End Module
