' Builds a bump-test history report for the node selected in tvwHistory and loads it into
' lvwPrintTest for printing. prtTestLog turns the node's path into serial, station and user
' filters and adds an optional one-month date range. It then runs a three-part UNION over the
' BUMP/LOG_HEAD tables and the USB table through one General.OleDbCon. Each record becomes three
' list rows: identity and overall judgement, test gas, and test result, with one cell per gas
' channel; BUMP records also read per-channel formatting data through LoData. It then sets widths
' and alignments in m_PrintAttr for the list's columns, and the Finally block disconnects the
' connection when one was created.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' dateGroup is either empty, which leaves dates unfiltered, or a string whose characters 0-3
	''' are the year and 5-6 the month, with character 4 ignored; a shorter or non-numeric value
	''' throws in Substring or CInt before the query runs.
	''' </summary>
	Private Sub prtTestLog(ByVal dateGroup As String)
		
        ' Starts as Nothing so the Finally block can tell whether the connection was ever
        ' constructed.
        Dim oleDbConLog As General.OleDbCon = Nothing
        ' The selected node's full path, whose backslash-separated segments are consumed left to
        ' right by the filter blocks below; a node must be selected or this line throws.
        Dim strHistName As String = tvwHistory.SelectedNode.FullPath
		
        Dim objDataReader As System.Data.Common.DbDataReader
        Dim objDataReaderLogDesc As System.Data.Common.DbDataReader
        Dim item As System.Windows.Forms.ListViewItem
			
		Dim intIdx As Short
		
		Dim i As Short
		Dim r As Short
		Dim strSql1 As String
		Dim strSql2 As String
		Dim strSqlWhere As String
		
		Dim title As String
		Dim titleFixed As String
		Dim titleTest As String
		Dim str123 As String
		Dim sub1 As System.Windows.Forms.ListViewItem.ListViewSubItem
		Dim strRemark As String
		Dim str As String
		Dim strFormat As String
		Dim sFmtRes As String
		
		Dim strForm As String
		Dim fSfRes As Single
		
		Dim strJudge As String
		Dim strSerial As String
		
		Dim tmpdate As Date
		Dim tmpdate1 As Date
		Dim tmpdate2 As Date

        Try
            ' One connection serves both the main query and the per-record LoData lookups.
            oleDbConLog = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            strSql1 = ""
            strSql2 = ""
            strSqlWhere = ""

            ' Each checked level consumes the leading path segment, so the checkboxes must match
            ' the tree's level order. Example: path A\B\C with serial and user checked gives
            ' SERIALNO = 'A' and USERID = 'B', because the unchecked station level does not
            ' consume B.
            If chkSerialNo.Checked Then
                ' InStr is 1-based and returns 0 when there is no backslash; then the whole
                ' remaining path is the value and the path becomes empty, so a later checked level
                ' filters on an empty string.
                intIdx = InStr(strHistName, Chr(92))
                If intIdx = 0 Then
                    strSqlWhere = strSqlWhere & " AND CH.SERIALNO = '" & strHistName.Substring(0).Replace("'", "''") & "'"
                    strHistName = ""
                Else
                    ' Substring(0, idx - 1) takes the text before the separator, and single quotes
                    ' are doubled so the value stays inside the SQL literal; Mid from idx + 1
                    ' keeps what follows.
                    strSqlWhere = strSqlWhere & " AND CH.SERIALNO = '" & strHistName.Substring(0, InStr(strHistName, Chr(92)) - 1).Replace("'", "''") & "'"
                    strHistName = VB.Mid(strHistName, InStr(strHistName, Chr(92)) + 1)
                End If
            End If

            ' Same consumption as the serial block, applied to whatever path remains.
            If chkStationID.Checked Then
                intIdx = InStr(strHistName, Chr(92))
                If intIdx = 0 Then
                    strSqlWhere = strSqlWhere & " AND CH.STATIONID = '" & strHistName.Substring(0).Replace("'", "''") & "'"
                    strHistName = ""
                Else
                    strSqlWhere = strSqlWhere & " AND CH.STATIONID = '" & strHistName.Substring(0, InStr(strHistName, Chr(92)) - 1).Replace("'", "''") & "'"
                    strHistName = VB.Mid(strHistName, InStr(strHistName, Chr(92)) + 1)
                End If
            End If

            ' Last level consumed; any segments left after it are ignored.
            If chkUserID.Checked Then
                intIdx = InStr(strHistName, Chr(92))
                If intIdx = 0 Then
                    strSqlWhere = strSqlWhere & " AND CH.USERID = '" & strHistName.Substring(0).Replace("'", "''") & "'"
                    strHistName = ""
                Else
                    strSqlWhere = strSqlWhere & " AND CH.USERID = '" & strHistName.Substring(0, InStr(strHistName, Chr(92)) - 1).Replace("'", "''") & "'"
                    strHistName = VB.Mid(strHistName, InStr(strHistName, Chr(92)) + 1)
                End If
            End If

            ''Condition Name
            strRemark = ""

            ''Coloum
            strSql2 = "SELECT"
            ' Column order fixes the reader indexes used later: 0-5 are identity, date and
            ' LUNCHBREAK, then six per gas group, so names are 6-11, POINT 24-29, UNIT 30-35,
            ' BEFORE 42-47, AFTER 48-53, JUDGE 54-59, ENABLE 60-65, and SEQNO is 66.
            strSql2 = strSql2 & " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
            strSql2 = strSql2 & " CH.LUNCHBREAK,"
            strSql2 = strSql2 & " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
            strSql2 = strSql2 & " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
            strSql2 = strSql2 & " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "
            strSql2 = strSql2 & " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "
            strSql2 = strSql2 & " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
            strSql2 = strSql2 & " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
            strSql2 = strSql2 & " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
            strSql2 = strSql2 & " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
            strSql2 = strSql2 & " CH.GAS1JUDGE, CH.GAS2JUDGE, CH.GAS3JUDGE, CH.GAS4JUDGE, CH.GAS5JUDGE, CH.GAS6JUDGE, "
            strSql2 = strSql2 & " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
            ' SEQNO at index 66 is the key passed to SimpleJudge and LoData for each BUMP record.
            strSql2 = strSql2 & " CH.SEQNO "

            ' Comma join; the join condition is in the WHERE clause below.
            strSql2 = strSql2 & " FROM BUMP AS CH, LOG_HEAD AS LH"

            strSql2 = strSql2 & " WHERE "
            ' strSql2 now holds the shared SELECT used by both BUMP branches; each branch appends
            ' its own DATE_PC condition, date range and filters.
            strSql2 = strSql2 & " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "

            strSql1 = strSql2
            ' Rows whose DATE_PC equals this fixed date literal are dated by CH.DATES; rows with
            ' any other non-null DATE_PC go to the second branch and are dated by DATE_PC, so such
            ' a row falls into exactly one branch.
            strSql1 = strSql1 & " AND CH.DATE_PC = #12/31/1899#"

            If dateGroup <> "" Then
                ' Builds a half-open range from the first day of the month to the first day of the
                ' next; the "s" format gives a sortable yyyy-MM-ddTHH:mm:ss string, and its first
                ' 10 characters keep only the date. AddMonths(1) turns month 12 into month 1 of
                ' the following year.
                strSql1 = strSql1 & "AND CH.DATES >= #" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            ' The identity filters are appended to every union branch, which is why the USB branch
            ' also aliases its table as CH.
            If strSqlWhere <> "" Then
                strSql1 = strSql1 & strSqlWhere
            End If


            ''PC
            strSql1 = strSql1 & " UNION "
            strSql1 = strSql1 & strSql2
            ' The PC branch repeats the shared SELECT but applies the month range to DATE_PC
            ' instead of DATES.
            strSql1 = strSql1 & " AND CH.DATE_PC <> #12/31/1899#"

            If dateGroup <> "" Then
                strSql1 = strSql1 & "AND CH.DATE_PC >= #" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CH.DATE_PC < #" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            If strSqlWhere <> "" Then
                strSql1 = strSql1 & strSqlWhere
            End If

            ''USB
            strSql1 = strSql1 & " UNION "
            ' The USB branch must return as many columns as the BUMP branches: identity and date,
            ' JUDGE at 5, four columns per gas at 6-29, CAL_BEFORE at 30-35, and padding after.
            ' UNION merges by position, so index 5 is LUNCHBREAK for BUMP rows but JUDGE text for
            ' USB rows.
            strSql1 = strSql1 & "SELECT"
            strSql1 = strSql1 & " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, "
            strSql1 = strSql1 & " JUDGE,"
            strSql1 = strSql1 & " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1,"
            strSql1 = strSql1 & " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2,"
            strSql1 = strSql1 & " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3,"
            strSql1 = strSql1 & " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4,"
            strSql1 = strSql1 & " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5,"
            strSql1 = strSql1 & " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6,"
            strSql1 = strSql1 & " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
            ' 5 + 10 + 10 + 6 = 31 empty literals fill positions 36 to 66, bringing the count to
            ' 67 like the BUMP branches.
            strSql1 = strSql1 & " '','','','','',"
            strSql1 = strSql1 & " '','','','','','','','','','',"
            strSql1 = strSql1 & " '','','','','','','','','','',"
            strSql1 = strSql1 & " '','','','','','' "

            strSql1 = strSql1 & " FROM USB CH"
            ' Only bump-test entries of the USB table are reported.
            strSql1 = strSql1 & " WHERE ITEM = 'BUMP TEST' "

            If dateGroup <> "" Then
                ' Same monthly range as the BUMP branches, applied to TIMEDATE.
                strSql1 = strSql1 & " AND TIMEDATE >= " & "#" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New DateTime(CInt(dateGroup.Substring(0, 4)), CInt(dateGroup.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
            End If

            If strSqlWhere <> "" Then
                strSql1 = strSql1 & strSqlWhere
            End If

            ' ORDER BY applies to the whole union, so records from all three branches are
            ' interleaved by serial number and then date; UNION also drops rows that are identical
            ' across branches.
            strSql1 = strSql1 & " ORDER BY CH.SERIALNO, LOGDATE"


            ''''''''''''''''
            ''
            ''  get total data
            ''
            ''''''''''''''''
            objDataReader = oleDbConLog.SelectSql(strSql1)


            ''''''''''''''''
            ''
            ''  initialize listview and printattr
            ''
            ''''''''''''''''
            item = Nothing
            sub1 = New System.Windows.Forms.ListViewItem.ListViewSubItem
            With lvwPrintTest
                ' One print attribute per list column; Preserve keeps values already held, such as
                ' ColumnName for columns 0-6, which this method does not set.
                ReDim Preserve m_PrintAttr(.Columns.Count - 1)
                ' Redrawing stays suspended until EndUpdate, after the print attributes are set.
                .BeginUpdate()
                .Items.Clear()

                ' Each database record adds three list rows.
                Do While objDataReader.Read()
                    ''''''''''''''''
                    ''
                    '' set first information
                    ''
                    ''''''''''''''''
                    item = .Items.Add(objDataReader.GetValue(0))
                    item.SubItems.Add(objDataReader.GetValue(1))
                    item.SubItems.Add(objDataReader.GetValue(2))
                    item.SubItems.Add(objDataReader.GetValue(3))
                    ' The date is shown in the general "G" format of the current culture.
                    item.SubItems.Add(Format(objDataReader.GetValue(4), "G"))

                    ' The layout is chosen only by whether column 5 is numeric: BUMP rows carry
                    ' the numeric LUNCHBREAK there and take this branch, while USB rows carry
                    ' JUDGE text and take the Else branch.
                    If IsNumeric(objDataReader.GetValue(5)) Then


                        ''''''''''''''''
                        ''
                        ''  calibration information
                        ''
                        ''''''''''''''''

                        ''check is judged

                        strJudge = ""
                        ' SimpleJudge maps the record key to 0, 1 or 2, shown as FAIL, PASS or
                        ' both; any other result leaves the cell empty.
                        Select Case SimpleJudge(objDataReader.GetValue(66), 6)
                            Case 0
                                strJudge = "FAIL"
                            Case 1
                                strJudge = "PASS"
                            Case 2
                                strJudge = "PASS & FAIL"
                        End Select
                        ' Column 5 of the first row holds the judgement and column 6 the row
                        ' label, so gas channels start at column 7.
                        item.SubItems.Add(strJudge)

                        ''After CALIBRATION
                        item.SubItems.Add(g_ClsAppMessage.GetMessage("String101"))

                        ' i walks gas-name positions from 6, and i - 6 is the channel offset added
                        ' to each group's base index.
                        For i = 6 To LVM_HISTORY_ID_COL
                            ''in the case of ignore gas set at PRE or POST CAL
                            If (objDataReader.GetValue(60 + i - 6) = False) Or (objDataReader.GetValue(42 + i - 6) Is System.DBNull.Value) OrElse (objDataReader.GetValue(42 + i - 6) = -101) Then
                                item.SubItems.Add("")

                            Else
                                ''value or range(concentration)
                                sFmtRes = g_ClsOther.GasValueFormat(CInt(objDataReader.GetValue(24 + i - 6)))
                                fSfRes = objDataReader.GetValue(LVM_HISTORY_LOGNO_COL + i - 6)
                                ' The cell reads as the gas name followed by the formatted value
                                ' and its UNIT in brackets.
                                strForm = objDataReader.GetValue(i) & "(" & Format(fSfRes, sFmtRes) & objDataReader.GetValue(30 + i - 6) & ")"
                                item.SubItems.Add(strForm)
                            End If
                        Next


                        ''''''''''''''''
                        ''
                        ''  test gas information
                        ''
                        ''''''''''''''''
                        ''header
                        item = .Items.Add("")
                        ' Blank cells 1-5 push the label into column 6 so channel values line up
                        ' under the first row's.
                        For i = 1 To 5
                            item.SubItems.Add("")
                        Next

                        ''Test Gas
                        item.SubItems.Add(g_ClsAppMessage.GetMessage("String104"))

                        objDataReaderLogDesc = Nothing
                        ' LoData fills objDataReaderLogDesc with formatting data for the same
                        ' SEQNO; only its first row is read, and both following rows use it.
                        LoData(objDataReader.GetValue(66), 6, oleDbConLog, objDataReaderLogDesc)
                        objDataReaderLogDesc.Read()

                        ' i runs over the BEFORE positions 42-47, and i - 42 is the channel
                        ' offset.
                        For i = 42 To 47
                            If (objDataReader.GetValue(60 + i - 42) = False) Or (objDataReader.GetValue(i) Is System.DBNull.Value) OrElse (objDataReader.GetValue(i) = -101) Then
                                ''in the case of ignore gas set at PRE or POST CAL
                                str123 = ""
                            Else
                                ' When the channel's AFTER value is an error code below -3, its
                                ' test gas cell shows "---" instead of a number.
                                If objDataReader.GetValue(48 + i - 42) < -3 Then
                                    str123 = "---"
                                Else
                                    ''value or range(concentration)
                                    str123 = g_ClsOther.RangeFormat(objDataReader.GetValue(i), objDataReader.GetValue(24 + i - 42), objDataReader.GetValue(LVM_HISTORY_LOGNO_COL + i - 42), _
                                                                    objDataReaderLogDesc.GetValue(LVM_HISTORY_LOGNO_COL + i - 42), objDataReaderLogDesc.GetValue(6 + i - 42), _
                                                                    objDataReaderLogDesc.GetValue(0 + i - 42) And &H1, objDataReader.GetValue(30 + i - 42), _
                                                                    objDataReaderLogDesc.GetValue(18 + i - 42), "")
                                End If
                            End If
                            item.SubItems.Add(str123)
                        Next

                        ''''''''''''''''
                        ''
                        ''  test result information
                        ''
                        ''''''''''''''''
                        ''header
                        item = .Items.Add("")
                        For i = 1 To 5
                            item.SubItems.Add("")
                        Next

                        ''Test Result
                        item.SubItems.Add(g_ClsAppMessage.GetMessage("String103"))

                        ' AFTER positions 48-53, offset i - 48; formatting mirrors the test gas
                        ' row except that RangeFormat gets bit &H2 of the LoData flag column
                        ' instead of bit &H1.
                        For i = 48 To 53
                            If (objDataReader.GetValue(60 + i - 48) = False) Or (objDataReader.GetValue(i) Is System.DBNull.Value) OrElse (objDataReader.GetValue(i) = -101) Then
                                ''in the case of ignore gas set at PRE or POST CAL
                                str123 = ""
                            Else
                                ' Values below -3 are error codes: -4 FLOW, -5 COMM, -6 ZERO, -7
                                ' CAP, anything else ERROR; -1 to -3 still go to RangeFormat.
                                If objDataReader.GetValue(i) < -3 Then

                                    Select Case CInt(objDataReader.GetValue(i))

                                        Case -4
                                            str123 = "FLOW"
                                        Case -5
                                            str123 = "COMM"
                                        Case -6
                                            str123 = "ZERO"
                                        Case -7
                                            str123 = "CAP"
                                        Case Else
                                            str123 = "ERROR"

                                    End Select

                                Else
                                    ''value or range(concentration)
                                    str123 = g_ClsOther.RangeFormat(objDataReader.GetValue(i), objDataReader.GetValue(24 + i - 48), objDataReader.GetValue(LVM_HISTORY_LOGNO_COL + i - 48), _
                                                     objDataReaderLogDesc.GetValue(LVM_HISTORY_LOGNO_COL + i - 48), objDataReaderLogDesc.GetValue(6 + i - 48), _
                                                     objDataReaderLogDesc.GetValue(0 + i - 48) And &H2, objDataReader.GetValue(30 + i - 48), _
                                                     objDataReaderLogDesc.GetValue(18 + i - 48), "")
                                End If
                            End If
                            ' An asterisk marks a channel whose JUDGE column equals 1; null or any
                            ' other value leaves it unmarked, and the marker is added even to an
                            ' empty cell.
                            If (objDataReader.GetValue(54 + i - 48) Is System.DBNull.Value) OrElse Not (objDataReader.GetValue(54 + i - 48) = 1) Then
                                item.SubItems.Add(str123)
                            Else
                                item.SubItems.Add(str123 & "*")
                            End If
                        Next

                        ' The LoData reader is closed per record, before the main reader advances.
                        objDataReaderLogDesc.Close()
                    Else
                        ''''''''''''''''
                        ''
                        ''  test gas information
                        ''
                        ''''''''''''''''
                        ''judge
                        item.SubItems.Add(g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(5)))

                        ''Gas
                        item.SubItems.Add("Gas")
                        ' USB rows hold four columns per gas, so stepping by 4 from 6 picks the
                        ' six gas names, from 7 the concentrations and from 8 the BUMP_BEFORE
                        ' values.
                        For i = 6 To 26 Step 4
                            item.SubItems.Add(g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(i)))
                        Next

                        ''header
                        item = .Items.Add("")
                        For i = 1 To 5
                            item.SubItems.Add("")
                        Next

                        ''Test Gas
                        item.SubItems.Add("Test Gas")
                        For i = 7 To 27 Step 4
                            item.SubItems.Add(g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(i)))
                        Next

                        ''''''''''''''''
                        ''
                        ''  test result information
                        ''
                        ''''''''''''''''
                        ''header
                        item = .Items.Add("")
                        For i = 1 To 5
                            item.SubItems.Add("")
                        Next


                        ''Test Result
                        item.SubItems.Add("Test Result")

                        For i = 8 To 28 Step 4
                            ' The RESULT column right after each shown value decides the marker:
                            ' the text "FAIL" appends an asterisk to the BUMP_BEFORE value.
                            If g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(i + 1)) = "FAIL" Then
                                item.SubItems.Add(g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(i) & "*"))
                            Else
                                item.SubItems.Add(g_ClsStringHandler.DBNull2NA(objDataReader.GetValue(i)))
                            End If
                        Next
                    End If

                Loop

                ' All rows are loaded; the attributes below depend only on the list's columns.
                objDataReader.Close()

                ''''''''''''''''
                ''
                ''  initialize printattr
                ''
                ''''''''''''''''
                Dim strFmt As System.Drawing.StringFormat = New System.Drawing.StringFormat
                ' Three shared StringFormat objects, one per alignment, are assigned by reference
                ' to matching columns.
                strFmt.Alignment = System.Drawing.StringAlignment.Near

                Dim strFmtRight As System.Drawing.StringFormat = New System.Drawing.StringFormat
                strFmtRight.Alignment = System.Drawing.StringAlignment.Far

                Dim strFmtCenter As System.Drawing.StringFormat = New System.Drawing.StringFormat
                strFmtCenter.Alignment = System.Drawing.StringAlignment.Center

                lvwPrintTest.Font = m_fntCalTest
                For i = 0 To .Columns.Count - 1
                    ' Every column after 6 is a channel column with width 75 and a name built from
                    ' its own index, so the first channel column, index 7, is named "Channel 7";
                    ' columns 0-6 get fixed widths only.
                    If i > 6 Then
                        m_PrintAttr(i).ColumnName = "Channel " & CStr(i)
                        m_PrintAttr(i).Width = 75

                    ElseIf i = 0 Then
                        m_PrintAttr(i).Width = 110
                    ElseIf i = 1 Then
                        m_PrintAttr(i).Width = 95
                    ElseIf i = 2 Then
                        m_PrintAttr(i).Width = 95
                    ElseIf i = 3 Then
                        m_PrintAttr(i).Width = 55
                    ElseIf i = 4 Then
                        m_PrintAttr(i).Width = 110
                    ElseIf i = 5 Then
                        m_PrintAttr(i).Width = 65
                    ElseIf i = 6 Then
                        m_PrintAttr(i).Width = 68
                    End If

                    ' Print alignment follows each list column's TextAlign.
                    Select Case .Columns(i).TextAlign
                        Case System.Windows.Forms.HorizontalAlignment.Center
                            m_PrintAttr(i).StrFormat = strFmtCenter
                        Case System.Windows.Forms.HorizontalAlignment.Left
                            m_PrintAttr(i).StrFormat = strFmt
                        Case System.Windows.Forms.HorizontalAlignment.Right
                            m_PrintAttr(i).StrFormat = strFmtRight
                    End Select
                Next
                .EndUpdate()
            End With
        Finally
            ' Disconnects only if the constructor succeeded; both readers were closed in the loop
            ' above.
            If Not oleDbConLog Is Nothing Then
                oleDbConLog.Disconnect()
            End If
        End Try
	End Sub
	
End Class
