''' <summary>
''' The globals that only the ITR-6 generator (008) reads, kept with mdmain. clsMain's fillers set
''' TempRetFileSec, GLRetType, Sec1399, Sec153, Sec92CD, GLManu, INDAS, TCS_2015 and TAXPay_2015 from
''' the client's rows; nothing sets the others, which only the passes of the years before 2020 read
''' (their schemas are not shipped), so those keep the values given here.
''' </summary>
Partial Public Module mdmain
    ' The return-filing section code ("21" an updated return, "14" no notice number), the return
    ' type, and whether the return is filed under section 139(9), 153 or 92CD.
    Public TempRetFileSec As String = ""
    Public GLRetType As String = ""
    Public Sec1399 As Boolean, Sec153 As Boolean, Sec92CD As Boolean
    ' A manufacturing concern; accounts kept under Ind AS.
    Public GLManu As Boolean, INDAS As Boolean
    ' Totals of Schedule TCS, Schedule IT and Schedules TDS2/TDS3, and whether each TDS schedule
    ' has rows.
    Public TCS_2015 As Double, TAXPay_2015 As Double
    Public TDSOTHSAL_2015 As Double, TDS3OTHSAL_2015 As Double
    Public TempT2 As Boolean, TempT3 As Boolean
    ' Whether Schedule 80G has donations at 50% with and without approval.
    Public FLG_50 As Boolean, FLG_NO_50 As Boolean
    ' The LossFrmSpecifiedBusCF lines of Schedule CFL for the previous four years.
    Public Loss1 As String = "", Loss2 As String = "", Loss3 As String = "", Loss4 As String = ""
    ' Long-term gains under section 112A, exempt and not exempt.
    Public TempNewCgain1 As Double, TempNewCgain2 As Double
End Module
