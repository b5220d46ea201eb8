' Appends a block of XML for a balance sheet or a profit and loss schedule to the file at
' ClientPath plus "_Dup", built from ret_taxauditnew rows for the current Glcode. Rows are read in
' pslno order, and each level of nesting depends on that order. A row's indentation comes from its
' first non-empty descr column. Figure and total rows become one-line elements with a value. Other
' headed rows open a group, and its closing tag waits in T1 to T4 until a later headbreak row
' writes it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft
Imports ADODB
Imports System.IO
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form
    Sub F_INDBSXML(ByVal TempType As String)
        ' Append mode creates the file if it is absent and otherwise keeps what earlier calls
        ' wrote, so sections appear in the order the caller invokes this method.
        Dim xmltxt As New FileStream(ClientPath & "_Dup", FileMode.Append)

        Dim RSBS As ADODB.Recordset
        Dim writer1 As StreamWriter = New StreamWriter(xmltxt)
        ' Pending closing tags for nesting levels one to four, each already padded to match its
        ' opening tag's indentation.
        Dim T1, T2, T3, T4 As String
        T1 = ""
        T2 = ""
        T3 = ""
        T4 = ""
        Dim NT1 As Double
        Dim xmlstring As String
        Dim tm0, tm1, tm2, tm3, tm4 As Boolean
        Dim HeadBreak As String = ""
        tm0 = False
        tm1 = False
        tm2 = False
        tm3 = False
        tm4 = False


        xmlstring = ""
        RSBS = New ADODB.Recordset
        ' A client-side static cursor gives a real RecordCount for the check below.
        RSBS.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        If TempType = "BAL" Then
            ' Quotes in Glcode are doubled so they stay inside the SQL string literal.
            RSBS.Open("select * from ret_taxauditnew where (d_type = 'INDBS' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            RSBS.Open("select * from ret_taxauditnew where (d_type = 'INDPL' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        If RSBS.RecordCount > 0 Then
            RSBS.MoveFirst()
            Do While Not RSBS.EOF
                ' Only rows with a head name or a headbreak flag produce output; other rows are
                ' skipped.
                If Trim(RSBS.Fields("xmlhead").Value & "") <> "" Or RSBS.Fields("headbreak").Value & "" = True Then
                    xmlstring = ""
                    NT1 = 0
                    ' Indentation encodes depth. For example, a row with empty descr1 and
                    ' non-empty descr2 gets 13 spaces, and a row with all four empty gets none.
                    If (RSBS.Fields("descr1").Value & "") <> "" Then
                        NT1 = 11
                    Else
                        If (RSBS.Fields("descr2").Value & "") <> "" Then
                            NT1 = 13
                        Else
                            If (RSBS.Fields("descr3").Value & "") <> "" Then
                                NT1 = 15
                            Else
                                If (RSBS.Fields("descr4").Value & "") <> "" Then
                                    NT1 = 17
                                End If
                            End If
                        End If
                    End If
                    xmlstring = Space(NT1) & "<" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                    ' Rows not flagged as fig, and the named totals and net blocks, are written as
                    ' complete leaf elements. For example, xmlhead "PBT" with figure "1234.5"
                    ' gives "<PBT>1234.5</PBT>", and a blank figure gives 0 through Val.
                    If RSBS.Fields("fig").Value & "" = False Or UCase(VB.Left(Trim(RSBS.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("OthersTotal") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("OthersAdvTotal") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("CapWrkProg") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("InvstPropNetBlock") Then
                        xmlstring = xmlstring & Val(RSBS.Fields("figure").Value & "") & "</" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                    ElseIf UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("BioAstNetBlock") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("OthIntAstNetBlock") Or UCase(Trim(RSBS.Fields("xmlhead").Value & "")) = UCase("GoodWlNetBlock") Then
                        xmlstring = xmlstring & Val(RSBS.Fields("figure").Value & "") & "</" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                    Else
                        ' Every other row opens a group. Its closing tag is kept for the level of
                        ' its first non-empty descr, replacing any earlier pending tag at that
                        ' level.
                        If Trim(RSBS.Fields("descr1").Value & "") <> "" Then
                            If Trim(RSBS.Fields("xmlhead").Value & "") <> "" Then
                                T1 = "           </" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                            End If
                        ElseIf Trim(RSBS.Fields("descr2").Value & "") <> "" Then
                            If Trim(RSBS.Fields("xmlhead").Value & "") <> "" Then
                                T2 = "             </" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                            End If
                        ElseIf Trim(RSBS.Fields("descr3").Value & "") <> "" Then
                            If Trim(RSBS.Fields("xmlhead").Value & "") <> "" Then
                                T3 = "               </" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                            End If
                        ElseIf Trim(RSBS.Fields("descr4").Value & "") <> "" Then
                            If Trim(RSBS.Fields("xmlhead").Value & "") <> "" Then
                                T4 = "                 </" & Trim(RSBS.Fields("xmlhead").Value & "") & ">"
                            End If

                        End If
                    End If

                    ' These filters drop the tags produced when a headbreak row has no head name.
                    If Trim(xmlstring) <> "<>" And Trim(xmlstring) <> "<>0</>" Then
                        writer1.WriteLine(xmlstring)
                    End If
                    ' A headbreak row closes pending groups according to its own depth. Rows at
                    ' depth 11 or with no indentation close nothing here.
                    If RSBS.Fields("headbreak").Value & "" = True Then
                        If NT1 = 13 Then
                            ' Under Equity, the inner level-two group is closed before Equity
                            ' itself so the tags nest correctly.
                            If Trim(T1) = "</Equity>" Then
                                writer1.WriteLine(T2)
                                T2 = ""
                            End If
                            writer1.WriteLine(T1)
                            T1 = ""

                        ElseIf NT1 = 15 Then
                            ' At depth 15, the level-two group is closed if one is pending;
                            ' otherwise the level-one group is closed.
                            If T2 <> "" Then
                                writer1.WriteLine(T2)
                                T2 = ""
                            Else
                                writer1.WriteLine(T1)
                                T1 = ""
                            End If

                        ElseIf NT1 = 17 Then
                            ' Under TermLoans, the level-four group is closed before TermLoans.
                            If Trim(T3) = "</TermLoans>" Then
                                writer1.WriteLine(T4)
                                T4 = ""
                            End If
                            writer1.WriteLine(T3)
                            T3 = ""
                        End If
                        ' NonCurrLiabilities is closed with a literal tag right after its total
                        ' row.
                        If Trim(RSBS.Fields("xmlhead").Value & "") = "TotalNonCurrLiab" Then
                            writer1.WriteLine("</NonCurrLiabilities>")
                        End If
                    End If
                End If
                RSBS.MoveNext()
            Loop
        End If
        RSBS.Close()
        RSBS = Nothing
        ' Closing the writer flushes buffered text and also closes the underlying FileStream.
        writer1.Close()
    End Sub

End Class
