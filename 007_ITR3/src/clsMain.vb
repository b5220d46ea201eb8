''' <summary>
''' The section fillers of the ITR generators: each *_Details(ds) reads the client's (mdmain.Glcode) rows
''' through mdmain.con and adds its section's rows to the DataSet the form read from its year's schema.
''' </summary>
Partial Public Class clsMain

    Public Sub CreationInfo_Details(ByVal ds As DataSet)
        If CreationInfo6(ds) Then Exit Sub
    End Sub

    Public Sub Form_ITR3_Details(ByVal ds As DataSet)
    End Sub

    Public Sub PartA_GEN1_Details(ByVal ds As DataSet)
        If PartA_GEN16(ds) Then Exit Sub
    End Sub

    Public Sub PartB_TI_Details(ByVal ds As DataSet)
        If Section6(ds, "PartB-TI") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub PartB_TTI_Details(ByVal ds As DataSet)
        If Section6(ds, "PartB_TTI") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub Verification_Details(ByVal ds As DataSet)
        If Verification6(ds) Then Exit Sub
    End Sub

    Public Sub TRP_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleS_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleHP_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleHP") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleIF_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleBPA_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleCGFor23_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleOS_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleOS") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleCYLA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleCYLA") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleBFLA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleBFLA", True) IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleCFL_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleCFL_Details_2008(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleVIA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleVIA") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleSPI_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleSI_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleSI") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleEI_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleEI") IsNot Nothing Then Exit Sub
    End Sub

    Public Sub ScheduleIT_Details(ByVal ds As DataSet)
        If ScheduleIT6(ds) Then Exit Sub
    End Sub

    Public Sub ScheduleAIR_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleTDS1_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleTDS2_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleTDS2") IsNot Nothing Then Exit Sub
    End Sub
End Class
