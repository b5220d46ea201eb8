' Builds the business-loss set-off part of an XML return file and appends it to the client's
' "_Dup" file. It reads the client's row from ret_PGBP, and in FillBusLoss_2014 also the SP35 row
' from efile. Each method opens the file in append mode, writes its elements and closes it.
' Elements therefore land in the order the methods are called. The assessment year, taken from the
' start of GlYear, decides which extra blocks are written.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class frmITR6
	Inherits System.Windows.Forms.Form
    Private Sub FillBusLoss_2014()
        Dim Rs As ADODB.Recordset
        Dim Cmd As ADODB.Command
        Dim str As String
        Dim fsSheet As System.IO.FileStream
        Dim swEFile As System.IO.StreamWriter
        ' Every amount starts at zero. A missing row or a non-qualifying figure then writes 0, and
        ' cursetoffA stays 0 when there is no loss.
        Dim curBLfromPGBP, curoth, curSHbol, cursetoff As Double
        Dim cursetoffA As Double
        curBLfromPGBP = 0 : curoth = 0 : curSHbol = 0 : cursetoffA = 0
        cursetoff = 0
        Rs = New ADODB.Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClientBatch
        Cmd = New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = "select * from ret_PGBP where code = ?"
        ' Math.Max keeps the declared parameter size at least 1, even when the trimmed code is
        ' empty.
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        Rs.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' A negative FIG_A37 is a business loss and is stored as a positive amount. A zero,
            ' positive or blank value leaves the loss at 0.
            If Val(Rs.Fields("FIG_A37").Value & "") < 0 Then
                curBLfromPGBP = Val(Rs.Fields("FIG_A37").Value & "") * -1
            End If

            If Val(Rs.Fields("FIG_A37").Value & "") < 0 Then
                curBLfromPGBP = Val(Rs.Fields("FIG_A37").Value & "") * -1
            End If

            ' Only a positive FIG_2615 counts as income for the set-off; a negative value is
            ' ignored.
            If Val(Rs.Fields("FIG_2615").Value & "") > 0 Then
                curoth = Val(Rs.Fields("FIG_2615").Value & "")
            End If

        End If
        Rs.Close()

        Cmd = New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = "select * from efile where code = ? and type = 'SP35'"
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        Rs.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' Only a positive num3 from the SP35 row is reported as the specified income.
            If Val(Rs.Fields("num3").Value & "") > 0 Then
                curSHbol = Val(Rs.Fields("num3").Value & "")
            End If
        End If
        Rs.Close()
        ' FileMode.Append creates the file if it is absent and adds text at its end, after
        ' anything already written.
        fsSheet = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        swEFile = New System.IO.StreamWriter(fsSheet)
        str = ""

        ' The year comes from the first four characters of GlYear. A non-numeric start gives Val
        ' 0, so this block and the 2019 block are skipped.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            swEFile.WriteLine("<LifeInsBusIncRefrdSec115B>")
            swEFile.WriteLine("<NetProfitLossRfrdSec115B>0</NetProfitLossRfrdSec115B>")
            swEFile.WriteLine("<LifeInsBusIncUs115B>0</LifeInsBusIncUs115B>")
            swEFile.WriteLine("</LifeInsBusIncRefrdSec115B>")
        End If

        swEFile.WriteLine("<BusSetoffCurrYr>")

        cursetoff = curBLfromPGBP
        swEFile.WriteLine("<LossSetOffOnBusLoss>" & curBLfromPGBP & "</LossSetOffOnBusLoss>")
        swEFile.WriteLine("<SpeculativeInc>")
        swEFile.WriteLine("<IncOfCurYrUnderThatHead>" & curoth & "</IncOfCurYrUnderThatHead>")

        ' The set-off is capped at the income. Loss 5000 and income 3000 give a set-off of 3000, 0
        ' left after it and 2000 loss remaining. Loss 2000 and income 3000 give a set-off of 2000
        ' and 1000 left after it.
        If cursetoff > 0 Then
            If cursetoff >= curoth Then
                swEFile.WriteLine("<BusLossSetoff>" & curoth & "</BusLossSetoff>")
                swEFile.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")
                cursetoffA = curoth
            Else
                swEFile.WriteLine("<BusLossSetoff>" & cursetoff & "</BusLossSetoff>")
                swEFile.WriteLine("<IncOfCurYrAfterSetOff>" & curoth - cursetoff & "</IncOfCurYrAfterSetOff>")
                cursetoffA = cursetoff
            End If
        Else
            swEFile.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
            swEFile.WriteLine("<IncOfCurYrAfterSetOff>" & curoth & "</IncOfCurYrAfterSetOff>")
        End If

        swEFile.WriteLine("</SpeculativeInc>")
        swEFile.WriteLine("<SpecifiedInc>")
        swEFile.WriteLine("<IncOfCurYrUnderThatHead>" & curSHbol & "</IncOfCurYrUnderThatHead>")
        ' No loss is set off against the specified income, so its after-set-off amount equals the
        ' income.
        swEFile.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
        swEFile.WriteLine("<IncOfCurYrAfterSetOff>" & curSHbol & "</IncOfCurYrAfterSetOff>")
        swEFile.WriteLine("</SpecifiedInc>")

        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            swEFile.WriteLine("<ProfGainUs115B>")
            swEFile.WriteLine("<IncOfCurYrUnderThatHead>" & 0 & "</IncOfCurYrUnderThatHead>")
            swEFile.WriteLine("<BusLossSetoff>" & 0 & "</BusLossSetoff>")
            swEFile.WriteLine("<IncOfCurYrAfterSetOff>" & 0 & "</IncOfCurYrAfterSetOff>")
            swEFile.WriteLine("</ProfGainUs115B>")
        End If

        swEFile.WriteLine("<TotLossSetOffOnBus>" & cursetoffA & "</TotLossSetOffOnBus>")
        ' The remaining loss is the loss minus the amount actually set off. It is 0 whenever there
        ' was no loss.
        swEFile.WriteLine("<LossRemainSetOffOnBus>" & curBLfromPGBP - cursetoffA & "</LossRemainSetOffOnBus>")
        swEFile.WriteLine("</BusSetoffCurrYr>")

        swEFile.Close()
    End Sub

    ''' <summary>
    ''' From 2019: appends, after PLUs44sChapXIIGOthrUs115B, the profit of a life insurance business
    ''' under section 115B and the profit from activities under rules 7A, 7B and 8, from the client's
    ''' ret_PGBP figures FIG_4B and FIG_4C (0 without a row).
    ''' </summary>
    Private Sub Fill_Bus_2019()
        Dim Rs As New ADODB.Recordset
        Dim Fig4b, Fig4c As Double
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Fig4b and Fig4c are Doubles and start at 0, so they are written as 0 when the client has
        ' no row.
        Rs.Open(NewSqlCommand(con, "select * from ret_PGBP where code = ?", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fig4b = Val(Rs.Fields("FIG_4B").Value & "")
            Fig4c = Val(Rs.Fields("FIG_4C").Value & "")
        End If
        Rs.Close()
        Dim swEFile As New System.IO.StreamWriter(New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        swEFile.WriteLine("<PLUs115BLifeInsBus>" & Fig4b & "</PLUs115BLifeInsBus>")
        swEFile.WriteLine("<PLFrmActRule7A7B8>" & Fig4c & "</PLFrmActRule7A7B8>")
        swEFile.Close()
    End Sub
End Class
