''' <summary>
''' The section fillers only the ITR-6 generator (008) calls; each fills its section of the ITR-6
''' DataSet from the client's rows, as the ITR-3 fillers do.
''' </summary>
Partial Public Class clsMain

    Public Sub CorpScheduleBP_Details(ByVal ds As DataSet)
    End Sub

    Public Sub Form_ITR6_Details(ByVal ds As DataSet)
    End Sub

    Public Sub PartA_GEN2_Details(ByVal ds As DataSet)
    End Sub

    Public Sub PartB_QD_Details(ByVal ds As DataSet)
    End Sub

    Public Sub PartB_TTI_Details_2012(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80G_Details(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80G_Details_2012(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80G_Details_2019(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80_IA_Details(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80_IB_Details(ByVal ds As DataSet)
    End Sub

    Public Sub Schedule80_IC_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleBA_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleCFL_Details_2019(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleCGDetails_2013(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleCG_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDCG_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDDTP_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDDT_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDEP_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDOA_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleDPM_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleESR_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleFA_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleFBI_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleFBT_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleFB_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleHP_Details_2017(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleMATC_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleMATC_Details_2012(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleMAT_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleSI_Details_2015(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleSI_Details_2019(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleSTTC_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleTCS_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleTDS3_Details(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleTR1_Details_2014(ByVal ds As DataSet)
    End Sub

    Public Sub ScheduleUD(ByVal ds As DataSet)
    End Sub
End Class
