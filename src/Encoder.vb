''' <summary>
''' Reversibly scrambles text with a fixed repeating key character string. Encrypt adds each
''' character code to a key character code and emits two hex digits per character, while Decrypt
''' parses each hex pair and subtracts the same key code. Empty input returns empty.
''' </summary>
Public Class Encoder
    Private Const sEncryptPassword As String = "Secret"

    Public Sub New()
    End Sub

    Public Function Encrypt(ByVal Message As String) As String
        Dim L As Integer
        Dim i As Integer
        Dim LPCode As Short
        Dim LPMesg As Short
        Dim Indx As Integer
        Dim NewCh As Double
        Dim Result As String

        Encrypt = ""
        Result = ""
        If Message = "" Then
            Encrypt = Message
            Exit Function
        End If
        L = Len(Message)
        Indx = Len(sEncryptPassword)
        For i = 1 To L
            LPMesg = Asc(Mid(Message, i, 1))
            ' The key position is (i Mod key length) + 1. It therefore starts at the second key
            ' character and reaches the first one at i equal to the key length.
            LPCode = Asc(Mid(sEncryptPassword, (i Mod Indx) + 1, 1))
            NewCh = LPMesg + LPCode
            ' Sums above 255 wrap by subtracting 255. For example, codes 200 and 100 give 300,
            ' which becomes 45 and is emitted as hex 2D.
            If NewCh > 255 Then NewCh = NewCh - 255
            Result = Result & Right("0" & Hex(NewCh), 2)
        Next i
        Encrypt = Result
    End Function


    Public Function Decrypt(ByVal Message As String) As String
        Dim L As Integer
        Dim i As Integer
        Dim LPCode As Short
        Dim LPMesg As Short
        Dim Indx As Integer
        Dim BadCh As Integer
        Dim NewMesg As String

        NewMesg = ""
        Decrypt = ""
        If Message = "" Then
            Decrypt = Message
            Exit Function
        End If
        ' Each character takes two hex digits, so a trailing odd digit is ignored by the integer
        ' division.
        L = Len(Message) \ 2
        Indx = Len(sEncryptPassword)
        On Error Resume Next
        For i = 1 To L
            LPMesg = "&h" & Mid(Message, ((i - 1) * 2) + 1, 2)
            LPCode = Asc(Mid(sEncryptPassword, (i Mod Indx) + 1, 1))
            BadCh = LPMesg - LPCode
            ' Undoes the wrap from Encrypt. For example, 45 minus 100 is -55, and adding 255
            ' restores 200.
            If BadCh < 0 Then
                BadCh = BadCh + 255
            End If
            NewMesg = NewMesg & Chr(BadCh)
        Next i
        Decrypt = NewMesg
    End Function

End Class
