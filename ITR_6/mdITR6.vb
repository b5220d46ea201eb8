''' <summary>
''' Values frmITR6 keeps for the return it writes: the client's PAN, the return file, the form name
''' and the e-filing password handed on after Generate, and the current-year capital gains.
''' </summary>
Public Module mdITR6
    Public GLPAN As String = ""
    Public TempFile As String = "", TempITR As String = "", TempPass As String = ""
    Public CFIG1 As Double, CFIG2 As Double, CFIG3 As Double, CFIG4 As Double, CFIG5 As Double
End Module
