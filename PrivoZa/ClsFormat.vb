''' <summary>
''' Puts commas in the whole part of a number written as text: rF.Indian 12,34,567.89, otherwise
''' 1,234,567.89. A leading "-" is counted as a digit (FormatN takes out the "-," this can give).
''' </summary>
Friend Class ClsFormat
    Public Function dFormatNUM(ByVal Num As String, ByVal nFormat As rF) As String
        Dim IntPart As String = Num, DecPart As String = "", Result As String = ""
        Dim Pos As Integer = InStr(Num, "."), Group As Integer = 3
        If Pos > 0 Then IntPart = Mid(Num, 1, Pos - 1) : DecPart = Mid(Num, Pos)
        Do While Len(IntPart) > Group
            Result = "," & Right(IntPart, Group) & Result
            IntPart = Left(IntPart, Len(IntPart) - Group)
            If nFormat = rF.Indian Then Group = 2
        Loop
        Return IntPart & Result & DecPart
    End Function
End Class
