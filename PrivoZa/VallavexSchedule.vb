Friend Class VallavexSchedule

    Sub Fill_Schedule(ByRef rTemp As VallavexTable, ByVal FormingQry As String)
        Dim TypeAmount As Double
        Dim TypepAmount As Double
        Dim R As DataRow

        Dim Temp As String = ""
        rTemp.Clear()

        Try
            rTemp.Columns.Add("ID", Type.GetType("System.Double"))
            rTemp.Columns.Add("A_ID", Type.GetType("System.Double"))
            rTemp.Columns.Add("A_Name", Type.GetType("System.String"))
            rTemp.Columns.Add("A_Type", Type.GetType("System.String"))
            rTemp.Columns.Add("A_Key", Type.GetType("System.String"))
            rTemp.Columns.Add("A_pKey", Type.GetType("System.String"))
            rTemp.Columns.Add("S_Num", Type.GetType("System.String"))
            rTemp.Columns.Add("S_Alpha", Type.GetType("System.String"))
        Catch ex As Exception
        End Try

        Dim rRec As New VallavexTable
        Dim rRec1 As New VallavexTable
        Dim rRec2 As New VallavexTable
        Dim rRec3 As New VallavexTable
        Dim t As Integer
        Dim I As Integer
        TypeAmount = 0
        TypepAmount = 0

        Dim VerticalType As String
        VerticalType = "BAL"
        Do
            rRec.OpenTable("SELECT * FROM M_Vertical_Form WHERE rtrim(v_type)='" & Trim(VerticalType) & "' AND v_name IS NOT NULL ORDER BY v_id ", CnnSQL)

            For t = 0 To rRec.Rows.Count - 1
                rRec1.OpenTable("SELECT a_name,A_key,A_type FROM u_Account WHERE rtrim(Code)='" & SqlText(Trim(AmCode)) & "' AND  A_name IS NOT NULL AND A_tempCode='" & SqlText(Trim("" & rRec.Rows(t)("v_TempCode") & "")) & "' " & FormingQry & " ", CnnSQL)
                If rRec1.Rows.Count > 0 Then
                    TypeAmount = SUM(Trim(rRec1.Rows(0)("A_Type")), "SELECT sum(A_bal) As rSum FROM u_Account WHERE A_group=0  AND A_Key Like '" & SqlText(rRec1.Rows(0)("A_Key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "' AND A_Type='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' " & FormingQry & " ")

                    TypepAmount = SUM(Trim(rRec1.Rows(0)("A_Type")), "SELECT sum(A_pbal) As rSum FROM u_Account WHERE A_Group=0 AND A_Key Like '" & SqlText(rRec1.Rows(0)("A_Key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' " & FormingQry & " ")

                    If Val(TypeAmount) <> 0 Or Val(TypepAmount) <> 0 Then
                        rRec2.OpenTable("SELECT Id,A_Id,A_Name,A_pKey,A_Key,A_Type,a_exp FROM U_Account WHERE A_Exp=0 AND A_Key LIKE '" & SqlText(rRec1.Rows(0)("A_Key")) & "%'  AND  rtrim(A_Type)='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "' " & FormingQry & " ORDER BY A_key,A_Order ", CnnSQL)
                        If rRec2.Rows.Count > 0 Then
                            Temp = rRec2.Rows(0)("A_Key")
                            For I = 0 To rRec2.Rows.Count - 1
                                If Mid(rRec2.Rows(I)("A_pKey"), 1, Len(Temp)) <> Temp Then
                                    TypeAmount = SUM(Trim(rRec2.Rows(I)("A_Type")), "SELECT sum(A_bal) As rSum FROM u_Account WHERE A_group=0  AND A_pKey Like '" & SqlText(rRec2.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec2.Rows(I)("A_Type"))) & "' " & FormingQry & " ")

                                    TypepAmount = SUM(Trim(rRec2.Rows(I)("A_Type")), "SELECT sum(A_pbal) As rSum FROM u_Account WHERE A_Group=0 AND A_pKey Like '" & SqlText(rRec2.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec2.Rows(I)("A_Type"))) & "' " & FormingQry & " ")
                                    If Val(TypeAmount) <> 0 Or Val(TypepAmount) <> 0 Then
                                        R = rTemp.NewRow
                                        R("Id") = rRec2.Rows(I)("Id")
                                        R("A_Id") = rRec2.Rows(I)("A_Id")
                                        R("A_Name") = rRec2.Rows(I)("A_Name")
                                        R("A_Type") = rRec2.Rows(I)("A_Type")
                                        R("A_Key") = rRec2.Rows(I)("A_Key")
                                        R("A_pKey") = rRec2.Rows(I)("A_pKey")
                                        R("S_Num") = "S-" & count
                                        R("S_Alpha") = "S-" & Alpha(64 + count)
                                        count = count + 1
                                        rTemp.Rows.Add(R)
                                        Temp = rRec2.Rows(I)("A_Key")
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            rRec.Dispose()
            rRec1.Dispose()
            rRec2.Dispose()
            If VerticalType = "BAL" Then
                VerticalType = "PL"
            Else
                Exit Do
            End If
        Loop

    End Sub
    Sub Fill_Schedule_HBAL(ByRef rTemp As VallavexTable, ByVal FormingQry As String)
        count = 1
        Dim TypeAmount As Double
        Dim TypepAmount As Double
        Dim R As DataRow

        Dim Temp As String = ""
        Dim Temp1 As String = ""
        rTemp.Clear()

        Try
            rTemp.Columns.Add("ID", Type.GetType("System.Double"))
            rTemp.Columns.Add("A_ID", Type.GetType("System.Double"))
            rTemp.Columns.Add("A_Name", Type.GetType("System.String"))
            rTemp.Columns.Add("A_Type", Type.GetType("System.String"))
            rTemp.Columns.Add("A_Key", Type.GetType("System.String"))
            rTemp.Columns.Add("A_pKey", Type.GetType("System.String"))
            rTemp.Columns.Add("S_Num", Type.GetType("System.String"))
            rTemp.Columns.Add("S_Alpha", Type.GetType("System.String"))
        Catch ex As Exception
        End Try

        Dim rRec As New VallavexTable
        Dim rRec1 As New VallavexTable
        Dim rRec3 As New VallavexTable
        Dim t As Integer
        Dim I As Integer
        TypeAmount = 0
        TypepAmount = 0

        Dim VerticalType As String
        VerticalType = "HBAL"
        rRec.OpenTable("SELECT * FROM M_Vertical_Form WHERE rtrim(v_type)='" & Trim(VerticalType) & "' AND v_name IS NOT NULL ORDER BY v_id ", CnnSQL)

        For t = 0 To rRec.Rows.Count - 1
            If Trim("" & rRec.Rows(t)("v_TempCode") & "") = "" Then
                rRec3.OpenTable("SELECT Id,A_Id,A_Name,A_pKey,A_Key,A_Type,a_exp FROM U_Account WHERE A_Exp=0 and code='" & SqlText(Trim(AmCode)) & "' and T_TYPE='ACCOUNT' and a_group=1 and a_type='" & SqlText(Trim("" & rRec.Rows(t)("v_Name") & "")) & "' order by a_key,a_pkey", CnnSQL)
                If rRec3.Rows.Count > 0 Then
                    Temp1 = rRec3.Rows(0)("A_Key")
                    For I = 0 To rRec3.Rows.Count - 1
                        If Mid(rRec3.Rows(I)("A_pKey"), 1, Len(Temp1)) <> Temp1 Then
                            TypeAmount = SUM(Trim(rRec3.Rows(I)("A_Type")), "SELECT sum(A_bal) As rSum FROM u_Account WHERE A_group=0  AND A_pKey Like '" & SqlText(rRec3.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec3.Rows(I)("A_Type"))) & "' " & FormingQry & " ")

                            TypepAmount = SUM(Trim(rRec3.Rows(I)("A_Type")), "SELECT sum(A_pbal) As rSum FROM u_Account WHERE A_Group=0 AND A_pKey Like '" & SqlText(rRec3.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec3.Rows(I)("A_Type"))) & "' " & FormingQry & " ")
                            If Val(TypeAmount) <> 0 Or Val(TypepAmount) <> 0 Then
                                R = rTemp.NewRow
                                R("Id") = rRec3.Rows(I)("Id")
                                R("A_Id") = rRec3.Rows(I)("A_Id")
                                R("A_Name") = rRec3.Rows(I)("A_Name")
                                R("A_Type") = rRec3.Rows(I)("A_Type")
                                R("A_Key") = rRec3.Rows(I)("A_Key")
                                R("A_pKey") = rRec3.Rows(I)("A_pKey")
                                R("S_Num") = "S-" & count
                                R("S_Alpha") = "S-" & Alpha(64 + count)
                                count = count + 1
                                rTemp.Rows.Add(R)
                                Temp1 = rRec3.Rows(I)("A_Key")
                            End If
                        End If
                    Next
                End If
            Else
                rRec1.OpenTable("SELECT a_name,A_key,A_type FROM u_Account WHERE rtrim(Code)='" & SqlText(Trim(AmCode)) & "' AND A_name IS NOT NULL AND A_tempCode='" & SqlText(Trim("" & rRec.Rows(t)("v_TempCode") & "")) & "' " & FormingQry & " ", CnnSQL)
                If rRec1.Rows.Count > 0 Then
                    TypeAmount = SUM(Trim(rRec1.Rows(0)("A_Type")), "SELECT sum(A_bal) As rSum FROM u_Account WHERE A_group=0  AND A_Key Like '" & SqlText(rRec1.Rows(0)("A_Key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' " & FormingQry & " ")

                    TypepAmount = SUM(Trim(rRec1.Rows(0)("A_Type")), "SELECT sum(A_pbal) As rSum FROM u_Account WHERE A_Group=0 AND A_Key Like '" & SqlText(rRec1.Rows(0)("A_Key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' " & FormingQry & " ")
                    If Val(TypeAmount) <> 0 Or Val(TypepAmount) <> 0 Then
                        rRec3.OpenTable("SELECT Id,A_Id,A_Name,A_pKey,A_Key,A_Type,a_exp FROM U_Account WHERE A_Exp=0 AND A_Key LIKE '" & SqlText(rRec1.Rows(0)("A_Key")) & "%'  AND  rtrim(A_Type)='" & SqlText(Trim(rRec1.Rows(0)("A_Type"))) & "' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "' " & FormingQry & " ORDER BY A_key,A_Order ", CnnSQL)
                        If rRec3.Rows.Count > 0 Then
                            Temp = rRec3.Rows(0)("A_Key")
                            For I = 0 To rRec3.Rows.Count - 1
                                If Mid(rRec3.Rows(I)("A_pKey"), 1, Len(Temp)) <> Temp Then
                                    TypeAmount = SUM(Trim(rRec3.Rows(I)("A_Type")), "SELECT sum(A_bal) As rSum FROM u_Account WHERE A_group=0  AND A_pKey Like '" & SqlText(rRec3.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec3.Rows(I)("A_Type"))) & "' " & FormingQry & " ")

                                    TypepAmount = SUM(Trim(rRec3.Rows(I)("A_Type")), "SELECT sum(A_pbal) As rSum FROM u_Account WHERE A_Group=0 AND A_pKey Like '" & SqlText(rRec3.Rows(I)("A_key")) & "%' AND rtrim(Code)='" & SqlText(Trim(AmCode)) & "'  AND A_Type='" & SqlText(Trim(rRec3.Rows(I)("A_Type"))) & "' " & FormingQry & " ")
                                    If Val(TypeAmount) <> 0 Or Val(TypepAmount) <> 0 Then
                                        R = rTemp.NewRow
                                        R("Id") = rRec3.Rows(I)("Id")
                                        R("A_Id") = rRec3.Rows(I)("A_Id")
                                        R("A_Name") = rRec3.Rows(I)("A_Name")
                                        R("A_Type") = rRec3.Rows(I)("A_Type")
                                        R("A_Key") = rRec3.Rows(I)("A_Key")
                                        R("A_pKey") = rRec3.Rows(I)("A_pKey")
                                        R("S_Num") = "S-" & count
                                        R("S_Alpha") = "S-" & Alpha(64 + count)
                                        count = count + 1
                                        rTemp.Rows.Add(R)
                                        Temp = rRec3.Rows(I)("A_Key")
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next
        rRec.Dispose()
        rRec1.Dispose()
        rRec3.Dispose()

    End Sub
    Function Alpha(ByVal ans As Integer) As String
        Dim A As String = ""
        If ans >= Asc("A") And ans <= Asc("Z") Then
            A = UCase(Chr(ans))
        ElseIf ans > Asc("Z") Then
            A = A + Alpha(ans - 26)
        End If
        Alpha = A
    End Function
    Private Function SqlText(ByVal Value As Object) As String
        Return Replace("" & Value, "'", "''")
    End Function
End Class
