' Rebuilds the history tree view by building one large union query over the log header table and
' its related event tables, then turning each result row into a path of nested tree nodes. The
' serial, station and user check boxes decide which leading columns the query returns. The type
' radio button decides whether the type column or the month-group column comes first. These same
' settings therefore decide both the SELECT lists and the tree levels. Each branch tags its rows
' with a numeric TYPE code, which the read loop maps to a message text and an icon. When
' m_SerialNo is set, every branch is filtered to that serial and the caption shows it.
Imports System.Data.OleDb
Imports DockingPC2.General
Imports DockingPC2.General.ConstantVar

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears the list, the detail area and the report buttons first, then builds the query, then
    ''' fills tvwHistory between BeginUpdate and EndUpdate. There is no Catch, so a failure in the
    ''' query or the tree build reaches the caller after the Finally block has ended the update and
    ''' disconnected.
    ''' </summary>
    Private Sub RefreshHistoryTree()
        Dim OleDbCon As OleDbCon = Nothing
        Dim oNode As TreeNode
        Dim sColumn As String
        Dim iColumn As Integer
        Dim iNode As Integer
        Dim pNode As TreeNode
        Dim sSQL As String
        Dim sNodeType As String
        Dim iModelCol As Integer
        Dim sVal As String
        Dim sColVal As String
        Dim sSerialNo As String
        ' Set only after BeginUpdate has run, so the Finally block calls EndUpdate exactly when
        ' one is owed.
        Dim bTreeUpdating As Boolean = False

        Try

            ' The caption shows the serial in parentheses only when m_SerialNo is non-empty; an
            ' empty value means the query below covers all serials.
            If m_SerialNo <> "" Then
                Me.Text = g_ClsAppMessage.GetMessage("String109") & "( " & m_SerialNo & " )"
            Else
                Me.Text = g_ClsAppMessage.GetMessage("String109")
            End If

            ' Resets the list view, buttons and detail area before any query runs, so they stay
            ' cleared even if the rebuild later throws.
            lvwHistory.Clear()
            pnlButton.Enabled = False
            btnReport.Enabled = False
            btnReportCSV.Enabled = False
            ClearHistoryDetail()

            ' Doubling each single quote lets the serial sit inside the quoted SQL literals
            ' appended to every branch; for example ab'c becomes ab''c.
            sSerialNo = Replace(m_SerialNo, "'", "''")

            ' The connection opened here is released only in the Finally block, which checks for
            ' Nothing in case this constructor throws.
            OleDbCon = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            '-------------------------------------------------------------
            ' Creating SQL for task processing
            '-------------------------------------------------------------
            sSQL = "SELECT DISTINCT"

            ' Every SELECT branch below appends the optional columns in this order, then MODEL,
            ' then TYPE and DATE_GROUP in the order the radio button picks. The unions match
            ' columns by position, so any change to one branch's column list must be made in all
            ' branches and in the ORDER BY.
            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            ' With rdbType checked, TYPE comes before DATE_GROUP, so the tree groups by type and
            ' then by month text; otherwise the month text is the upper level. The literal 1 is
            ' the TYPE code for LOG_HEAD rows whose TYPES is 2.
            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 1 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 1 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            ' Each plain LOG_HEAD branch matches one TYPES value and relabels it with its own TYPE
            ' code, so stored and displayed codes differ: 2 becomes 1 here, 1 becomes 4 in the
            ' next branch, 9 becomes 7, 16 becomes 15 and 13 becomes 9.
            sSQL = sSQL & " WHERE TYPES =" & 2

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            ' Later branches are wrapped in parentheses and joined with UNION ALL, so rows
            ' repeated across branches are not removed by the query. The tree absorbs them
            ' instead, because it reuses an existing sibling node with the same text rather than
            ' adding another.
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 4 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 4 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE TYPES =" & 1

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 7 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 7 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE TYPES =" & 9

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                ' CHISTORY rows are split in two by CAL_DATE_PC. Rows equal to the fixed date
                ' literal are grouped by CH.DATES, all others by CAL_DATE_PC, and both halves are
                ' tagged TYPE 2.
                sSQL = sSQL & " MODEL, " & 2 & " AS TYPE, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(CH.DATES,'yyyy/MM') AS DATE_GROUP, " & 2 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            sSQL = sSQL & " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC = #12/31/1899#"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            ' Plain UNION here drops rows repeated between the two CHISTORY halves, which share
            ' TYPE 2 and can produce the same month text.
            sSQL = sSQL & " UNION"

            sSQL = sSQL & " SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 2 & " AS TYPE, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(CH.CAL_DATE_PC,'yyyy/MM') AS DATE_GROUP, " & 2 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, CHISTORY AS CH"
            sSQL = sSQL & " WHERE LH.SEQNO = CH.RELNO AND CH.CAL_DATE_PC <> #12/31/1899#"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT "

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                ' USB rows whose ITEM is CALIBRATION join the CHISTORY rows under the same TYPE
                ' code 2, grouped by TIMEDATE, so they land under one label.
                sSQL = sSQL & "MODEL, " & 2 & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                sSQL = sSQL & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & 2 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM USB"
            sSQL = sSQL & " WHERE ITEM = 'CALIBRATION'"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                ' BUMP rows follow the same split as CHISTORY: B.DATES is used when DATE_PC equals
                ' the fixed date literal, DATE_PC otherwise, and both halves are tagged TYPE 6.
                sSQL = sSQL & " MODEL, " & 6 & " AS TYPE, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(B.DATES,'yyyy/MM') AS DATE_GROUP, " & 6 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, BUMP AS B"
            sSQL = sSQL & " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC = #12/31/1899#"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & " UNION "
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 6 & " AS TYPE, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(B.DATE_PC,'yyyy/MM') AS DATE_GROUP, " & 6 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, BUMP AS B"
            sSQL = sSQL & " WHERE LH.SEQNO = B.RELNO AND B.DATE_PC <> #12/31/1899#"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT "

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                ' USB rows with ITEM BUMP TEST are added under the same TYPE 6 as the BUMP
                ' branches, grouped by TIMEDATE.
                sSQL = sSQL & "MODEL, " & 6 & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                sSQL = sSQL & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & 6 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM USB"
            sSQL = sSQL & " WHERE ITEM = 'BUMP TEST'"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 8 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 8 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            ' Here LVM_HISTORY_ID_COL is the LOG_HEAD TYPES value to match, and the matching rows
            ' are tagged TYPE 8.
            sSQL = sSQL & " WHERE TYPES =" & LVM_HISTORY_ID_COL

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 15 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 15 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE TYPES =" & 16

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 9 & " AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP, " & 9 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE TYPES =" & 13

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                ' This parenthesized group merges alarm and trouble event rows with plain UNION,
                ' plus power and setting events when those are enabled. All but setting events
                ' share TYPE 3, so they collapse into one type node per month.
                sSQL = sSQL & " MODEL, " & 3 & " AS TYPE, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(AE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, ALARM_EVENT AS AE"
            sSQL = sSQL & " WHERE LH.SEQNO = AE.RELNO"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & " UNION "
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & 3 & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, TROUBLE_EVENT AS TE"
            sSQL = sSQL & " WHERE LH.SEQNO = TE.RELNO"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            ' g_Setting.VisiblePowerEvent adds POWER_EVENT rows under TYPE 3; reusing the TE alias
            ' works because an alias only has to be unique within its own SELECT.
            If g_Setting.VisiblePowerEvent = True Then
                sSQL = sSQL & " UNION "
                sSQL = sSQL & "SELECT DISTINCT"

                If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
                If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
                If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

                If rdbType.Checked = True Then
                    sSQL = sSQL & " MODEL, " & 3 & " AS TYPE, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP"
                Else
                    sSQL = sSQL & " MODEL, FORMAT(TE.DATES,'yyyy/MM') AS DATE_GROUP, " & 3 & " AS TYPE"
                End If

                sSQL = sSQL & " FROM LOG_HEAD AS LH, POWER_EVENT AS TE"
                sSQL = sSQL & " WHERE LH.SEQNO = TE.RELNO"

                If m_SerialNo <> "" Then
                    sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
                End If
            End If

            ' g_Setting.VisibleSettingChangeEvent adds SETTING_EVENT rows under their own TYPE 10,
            ' grouped by CHANGE_DATE rather than DATES.
            If g_Setting.VisibleSettingChangeEvent = True Then
                sSQL = sSQL & " UNION "
                sSQL = sSQL & "SELECT DISTINCT"

                If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
                If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
                If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

                If rdbType.Checked = True Then
                    sSQL = sSQL & " MODEL, " & 10 & " AS TYPE, FORMAT(SE.CHANGE_DATE,'yyyy/MM') AS DATE_GROUP"
                Else
                    sSQL = sSQL & " MODEL, FORMAT(SE.CHANGE_DATE,'yyyy/MM') AS DATE_GROUP, " & 10 & " AS TYPE"
                End If

                sSQL = sSQL & " FROM LOG_HEAD AS LH, SETTING_EVENT AS SE"
                sSQL = sSQL & " WHERE LH.SEQNO = SE.RELNO"

                If m_SerialNo <> "" Then
                    sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
                End If
            End If

            ' Closes the event group. The ALARM_CHECK branch that follows is joined by plain UNION
            ' rather than UNION ALL, and it uses LVM_HISTORY_ID_COL as the TYPE code itself.
            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION "
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " LH.SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " LH.STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " LH.USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " MODEL, " & LVM_HISTORY_ID_COL & " AS TYPE, FORMAT(AC.DATES,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(AC.DATES,'yyyy/MM') AS DATE_GROUP, " & LVM_HISTORY_ID_COL & " AS TYPE"
            End If

            sSQL = sSQL & " FROM LOG_HEAD AS LH, ALARM_CHECK AS AC"
            sSQL = sSQL & " WHERE LH.SEQNO = AC.RELNO"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND LH.SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT "

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                ' USB rows with ITEM ALARM CHECK get the same TYPE code as the ALARM_CHECK branch,
                ' so both land under one label.
                sSQL = sSQL & "MODEL, " & LVM_HISTORY_ID_COL & " AS TYPE, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP"
            Else
                sSQL = sSQL & "MODEL, FORMAT(TIMEDATE,'yyyy/MM')  AS DATE_GROUP, " & LVM_HISTORY_ID_COL & " AS TYPE"
            End If

            sSQL = sSQL & " FROM USB"
            sSQL = sSQL & " WHERE ITEM = 'ALARM CHECK'"

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            sSQL = sSQL & " UNION ALL"
            sSQL = sSQL & " ("
            sSQL = sSQL & "SELECT DISTINCT"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                ' IDS rows count only when NOTE is not an empty string; they are grouped by
                ' LOAD_DATE and tagged TYPE 5.
                sSQL = sSQL & " MODEL, " & 5 & " AS TYPE, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP"
            Else
                sSQL = sSQL & " MODEL, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP, " & 5 & " AS TYPE"
            End If

            sSQL = sSQL & " FROM IDS "
            sSQL = sSQL & " WHERE [NOTE] <> '' "

            If m_SerialNo <> "" Then
                sSQL = sSQL & " AND SERIALNO = '" & sSerialNo & "'"
            End If

            sSQL = sSQL & ")"
            ' The sort uses the same leading columns, then type and month or month and type. Nodes
            ' are added in row order, so this order decides the order of siblings in the tree.
            sSQL = sSQL & " ORDER BY"

            If chkSerialNo.Checked = True Then sSQL = sSQL & " SERIALNO,"
            If chkStationID.Checked = True Then sSQL = sSQL & " STATIONID,"
            If chkUserID.Checked = True Then sSQL = sSQL & " USERID,"

            If rdbType.Checked = True Then
                sSQL = sSQL & " TYPE, DATE_GROUP"
            Else
                sSQL = sSQL & " DATE_GROUP, TYPE"
            End If

            Dim oDR As System.Data.Common.DbDataReader = OleDbCon.SelectSql(sSQL)

            tvwHistory.BeginUpdate()
            bTreeUpdating = True
            tvwHistory.Nodes.Clear()
            ' MODEL's ordinal is looked up once so a serial node's icon can be chosen from the
            ' same row, even though MODEL never becomes a node.
            iModelCol = oDR.GetOrdinal("MODEL")

            Do While oDR.Read()
                ' Each row starts again at the root, and pNode then moves down one level for each
                ' non-MODEL column.
                pNode = Nothing

                ' For example, with the serial and user boxes checked and rdbType checked, the
                ' columns are SERIALNO, USERID, MODEL, TYPE, DATE_GROUP. Each row then becomes
                ' serial, user, type label and month text, four levels deep.
                For iColumn = 0 To oDR.FieldCount - 1
                    sColumn = oDR.GetName(iColumn)

                    If sColumn <> "MODEL" Then
                        sColVal = oDR.GetValue(iColumn)

                        ' TYPE codes arrive as numbers and are compared as text; a code with no
                        ' match below keeps its digits as the node text.
                        If sColumn = "TYPE" Then
                            sVal = sColVal

                            If sVal = "4" Then
                                sColVal = g_ClsAppMessage.GetMessage("String061")
                            ElseIf sVal = "1" Then
                                sColVal = g_ClsAppMessage.GetMessage("String062")
                            ElseIf sVal = "2" Then
                                sColVal = g_ClsAppMessage.GetMessage("String063")
                            ElseIf sVal = "6" Then
                                sColVal = g_ClsAppMessage.GetMessage("String064")
                            ElseIf sVal = "3" Then
                                sColVal = g_ClsAppMessage.GetMessage("String065")
                            ElseIf sVal = "5" Then
                                sColVal = g_ClsAppMessage.GetMessage("String066")
                            ElseIf sVal = "7" Then
                                sColVal = g_ClsAppMessage.GetMessage("String069")
                            ElseIf sVal = "8" Then
                                sColVal = g_ClsAppMessage.GetMessage("String070")
                            ElseIf sVal = "9" Then
                                sColVal = g_ClsAppMessage.GetMessage("String080")
                            ElseIf sVal = "10" Then
                                sColVal = g_ClsAppMessage.GetMessage("String233")
                            ElseIf sVal = CStr(LVM_HISTORY_ID_COL) Then
                                sColVal = g_ClsAppMessage.GetMessage("String234")
                            ElseIf sVal = "15" Then
                                sColVal = g_ClsAppMessage.GetMessage("String238")
                            End If
                        End If

                        ' The lookup searches only the current parent's children, so equal texts
                        ' under different parents become separate nodes, while a repeat under the
                        ' same parent is reused; a result of -1 means no match.
                        If pNode Is Nothing Then
                            iNode = g_ClsOther.GetTreeViewNodeIndex(tvwHistory.Nodes, sColVal)
                        Else
                            iNode = g_ClsOther.GetTreeViewNodeIndex(pNode.Nodes, sColVal)
                        End If

                        If iNode = -1 Then

                            If pNode Is Nothing Then
                                oNode = tvwHistory.Nodes.Add(sColVal)
                            Else
                                oNode = pNode.Nodes.Add(sColVal)
                            End If

                            sNodeType = sColumn

                            ' Type icons are picked by comparing the node text back to the same
                            ' messages; if two messages returned identical text, the first
                            ' matching branch would win. The TYPE 5 label uses
                            ' LVM_HISTORY_LOGNO_COL as its icon index.
                            If sNodeType = "TYPE" Then

                                sVal = sColVal

                                If sVal = g_ClsAppMessage.GetMessage("String061") Then
                                    oNode.ImageIndex = 3
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String062") Then
                                    oNode.ImageIndex = 4
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String063") Then
                                    oNode.ImageIndex = 5
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String064") Then
                                    oNode.ImageIndex = 6
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String065") Then
                                    oNode.ImageIndex = 7
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String066") Then
                                    oNode.ImageIndex = LVM_HISTORY_LOGNO_COL
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String069") Then
                                    oNode.ImageIndex = 14
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String070") Then
                                    oNode.ImageIndex = 16
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String080") Then
                                    oNode.ImageIndex = 18
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String233") Then
                                    oNode.ImageIndex = 20
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String234") Then
                                    oNode.ImageIndex = 23
                                ElseIf sVal = g_ClsAppMessage.GetMessage("String238") Then
                                    oNode.ImageIndex = 28
                                End If
                            ElseIf sNodeType = "SERIALNO" Then
                                ' Serial nodes take their icon from the row's trimmed MODEL value.
                                ' Two specific model strings get icons 21 and 25, and any other
                                ' model leaves ImageIndex unset.
                                sVal = Trim(oDR.GetValue(iModelCol))

                                If sVal = "GX-6000" Then
                                    oNode.ImageIndex = 21
                                ElseIf sVal = "CX-5" Then
                                    oNode.ImageIndex = 25
                                End If
                            ElseIf sNodeType = "STATIONID" Then
                                oNode.ImageIndex = 0
                            ElseIf sNodeType = "USERID" Then
                                oNode.ImageIndex = 1
                            Else
                                oNode.ImageIndex = 2
                            End If

                            ' Copying the index keeps the same icon when the node is selected.
                            oNode.SelectedImageIndex = oNode.ImageIndex
                        Else

                            ' A match means this value was already added by an earlier row with
                            ' the same leading path, so that node is reused.
                            If pNode Is Nothing Then
                                'Existed
                                oNode = tvwHistory.Nodes(iNode)
                            Else
                                'Existed
                                oNode = pNode.Nodes.Item(iNode)
                            End If
                        End If

                        ' Whether new or reused, the node becomes the parent for the next column,
                        ' which is what nests each row's values.
                        pNode = oNode
                    End If
                Next
            Loop

            ' Closes the reader before the Finally block disconnects the connection it read from.
            oDR.Close()

        Finally
            ' Runs whether the query and tree build succeed or throw, so the tree redraws again and
            ' an opened connection is released either way.
            If bTreeUpdating Then
                tvwHistory.EndUpdate()
            End If
            If Not OleDbCon Is Nothing Then
                OleDbCon.Disconnect()
            End If
        End Try
    End Sub

End Class
