' Shows the outcome of the newest bump test, calibration or alarm check. Each one appears as a
' banner label plus a list of failing cradles, read from the BUMP, CHISTORY or ALARM_CHECK table.
' The caller passes a result type to RefreshResult, which opens a database connection, queries
' that one section, fills its ListView and turns the section's label red or green. A timer started
' at load swaps each label's colors so the banners blink. Column clicks re-sort any of the three
' lists through Comparer objects installed at load, and activating a row opens or reuses a frmLog
' owned by the main form. The OK button returns control to the main form, wrapping its work
' between COMCheckControl(False) and COMCheckControl(True).
Imports DockingPC2.General
Imports System.Threading

Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used on column click to build new sorters. After Load it refers to the Comparer on lvwCal,
    ''' while each list view keeps its own Comparer as ListViewItemSorter.
    ''' </summary>
    Private m_Comp As Comparer = New Comparer

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
Handles MyBase.Load

        ' Takes the font from the global settings so this form matches the rest of the program.
        Me.Font = g_Setting.Font

        ' Uses the designer size as the minimum, so the user can enlarge the form but not shrink
        ' it.
        Me.MinimumSize = New Size(Me.Width, Me.Height)

        ' Each list gets its own Comparer, so the sort state read back in the column-click handler
        ' belongs to that list. m_Comp is overwritten three times and ends on lvwCal's instance.
        m_Comp = New Comparer
        lvwBump.ListViewItemSorter = m_Comp

        m_Comp = New Comparer
        lvwAlarm.ListViewItemSorter = m_Comp

        m_Comp = New Comparer
        lvwCal.ListViewItemSorter = m_Comp

        ' Ticks every 800 ms and drives tmrInverse_Tick, which swaps the colors of all three
        ' banner labels. A red or green banner therefore alternates with its text color.
        tmrInverse.Interval = 800
        tmrInverse.Enabled = True

    End Sub


    ''' <summary>
    ''' ResultType 0 fills the bump section, 1 the calibration section and 2 the alarm section; any
    ''' other value just opens and closes the connection. Only the chosen section's panel is made
    ''' visible, so a caller wanting several sections calls this once per type. Errors are logged,
    ''' not shown, and the connection is disconnected in Finally on every path.
    ''' </summary>
    Public Sub RefreshResult(ByVal ResultType As Short)

        Dim I As Short
        Dim No As String
        Dim OleDbCon As OleDbCon = Nothing
        Dim strSerNo As String
        Dim strUserID As String
        Dim utChangeItem As ListViewItem = Nothing
        Dim SQLwhere As String
        Dim SQLstr As String
        Dim sDate As DateTime
        Dim strMsg As String
        Dim Num As Short
        Dim Value As Single
        Dim bJudge As Boolean
        Dim utSub As ListViewItem.ListViewSubItem
        Dim GasName As String
        Dim strGasName As String
        Dim iStr As Short
        Dim Judge As Short
        Dim utDevice As BaseDevice
        Dim utResult43 As BaseCommunication.StructureCommandResponse43
        Dim Serial As String
        Dim utReader As System.Data.Common.DbDataReader

        Try
            ' One connection per call, released in the Finally block at the end.
            OleDbCon = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD", 1000, 10)

            If ResultType = 0 Then

                pnlBump.Visible = True

                lvwBump.BeginUpdate()

                ' strUnion is empty on the first pass and " UNION ALL " afterwards. This joins the
                ' six per-sensor SELECTs and the trailing process-error SELECT into one statement.
                Dim strUnion As String
                strUnion = ""
                SQLstr = ""
                '20081021 센서별로 얻는다
                For I = 1 To 6
                    SQLstr = SQLstr & strUnion
                    SQLstr = SQLstr & "SELECT"
                    SQLstr = SQLstr & " CRADLE,"
                    SQLstr = SQLstr & " SERIALNO,"
                    SQLstr = SQLstr & " USERID,"
                    SQLstr = SQLstr & " DATE_PC,"
                    ' Each pass aliases sensor I's columns to shared names so all seven SELECTs
                    ' have one column list. Reader indexes: 0 CRADLE, 1 SERIALNO, 2 USERID, 3
                    ' DATE_PC, 4 SENSOR, 5 FULLSCALE, 6 DIGIT, 7 POINT, 8 UNIT, 9 JUDGE, 10 GASNO.
                    SQLstr = SQLstr & " GAS" & I & "NAME AS SENSOR ,"
                    SQLstr = SQLstr & " GAS" & I & "FULL AS FULLSCALE ,"
                    SQLstr = SQLstr & " GAS" & I & "DESIT AS DIGIT ,"
                    SQLstr = SQLstr & " GAS" & I & "POINT AS POINT ,"
                    SQLstr = SQLstr & " GAS" & I & "UNIT AS UNIT ,"
                    SQLstr = SQLstr & " GAS" & I & "JUDGE AS JUDGE ,"
                    SQLstr = SQLstr & I & " AS GASNO"
                    SQLstr = SQLstr & " FROM BUMP"
                    ' The subquery finds the newest DATE_PC, ignoring rows stamped #12/31/1899#.
                    ' Only rows with exactly that timestamp are returned, so the list shows the
                    ' last run only.
                    SQLstr = SQLstr & " WHERE DATE_PC = " & _
                    "(SELECT MAX(DATE_PC) FROM BUMP WHERE DATE_PC " & _
                                      "<> " & OleDbCon.Val2SqlStr(#12/31/1899#) & " ) "
                    ' Sensor rows come only from records without a process error, and only for
                    ' sensors whose JUDGE column is non-zero.
                    SQLstr = SQLstr & " AND PROCESS_ERR = " & 0

                    SQLstr = SQLstr & " AND GAS" & I & "JUDGE" & " <> " & 0
                    strUnion = " UNION ALL "
                Next
                SQLstr = SQLstr & strUnion
                SQLstr = SQLstr & "SELECT"
                SQLstr = SQLstr & " CRADLE,"
                SQLstr = SQLstr & " SERIALNO,"
                SQLstr = SQLstr & " USERID,"
                SQLstr = SQLstr & " DATE_PC,"
                ' Process-error rows put PROCESS_ERR in the SENSOR slot, blank strings in the
                ' other sensor columns and GASNO 0. The reader loop uses GASNO 0 to recognise
                ' them.
                SQLstr = SQLstr & " PROCESS_ERR AS SENSOR,"
                SQLstr = SQLstr & " '' AS FULLSCALE,"
                SQLstr = SQLstr & " '' AS DIGIT ,"
                SQLstr = SQLstr & " '' AS POINT ,"
                SQLstr = SQLstr & " '' AS UNIT ,"
                SQLstr = SQLstr & " '' AS JUDGE ,"
                SQLstr = SQLstr & "  0 AS GASNO"
                SQLstr = SQLstr & " FROM BUMP"
                SQLstr = SQLstr & " WHERE DATE_PC = " & _
                "(SELECT MAX(DATE_PC) FROM BUMP WHERE DATE_PC " & _
                                  "<> " & OleDbCon.Val2SqlStr(#12/31/1899#) & " ) "
                SQLstr = SQLstr & " AND PROCESS_ERR < 0 "
                ' Ordering by CRADLE then GASNO keeps each cradle's rows together and puts its
                ' process-error row (GASNO 0) first. The per-cradle grouping in the loop depends
                ' on this order.
                SQLstr = SQLstr & "ORDER BY CRADLE,GASNO"

                utReader = OleDbCon.SelectSql(SQLstr)

                ' No holds the cradle value of the list item being built; -1 marks that no item
                ' has been started yet.
                No = CStr(-1)

                Do While utReader.Read

                    ' strSerNo takes column 0 (CRADLE) and Serial takes column 1 (SERIALNO). Judge
                    ' takes GASNO, which is 0 for process-error rows and 1 to 6 for sensor rows.
                    strSerNo = utReader.GetValue(0)
                    sDate = utReader.GetValue(3)
                    Judge = utReader.GetValue(10)
                    Serial = utReader.GetValue(1)
                    strUserID = utReader.GetValue(2)
                    GasName = utReader.GetValue(4)
                    If Judge <> 0 Then
                        strGasName = utReader.GetValue(8)
                        ' If the device is found by serial number among the cradles, Value is the
                        ' live concentration for gas index Judge-1 from the cradle's
                        ' BravaniaResult; otherwise it is FULLSCALE from the table. Example: a
                        ' GASNO 3 row reads Gas(2).
                        utDevice = g_Cradles.DeviceBySerialNo(Serial)
                        If utDevice Is Nothing Then
                            Value = utReader.GetValue(5)
                        Else
                            utResult43 = utDevice.Cradle.BravaniaResult
                            Value = utResult43.Gas(Judge - 1).Concentration
                        End If
                        ' Num comes from the POINT column and is passed with Value to
                        ' GasNameAndUnitStr to format the message.
                        Num = utReader.GetValue(7)
                    Else
                        strGasName = ""
                        Value = 0
                        Num = 0
                    End If
                    If Judge = 0 Then
                        bJudge = False
                        ' Here GasName holds PROCESS_ERR. Each known CommErrType gets fixed text;
                        ' any other negative code becomes SYSTEM ERROR.
                        Select Case GasName
                            Case CommErrType.INSUFFICIENT_FLOW_ERROR
                                strMsg = "INSUFFICIENT FLOW"
                            Case CommErrType.COMMUNICATION_ERROR
                                strMsg = "COMMUNICATION ERROR"
                            Case CommErrType.ZERO_CALIBRATION_ERROR
                                strMsg = "ZERO CALIBRATION FAIL"
                            Case CommErrType.CAP_FAIL_SELFTEST_ERROR
                                strMsg = "CAP ERROR"
                            Case Else
                                strMsg = "SYSTEM ERROR"
                        End Select
                    Else
                        ' JUDGE 1 marks a failed sensor, which is listed (bJudge False). 2 and
                        ' every other value count as passed and add nothing to the list.
                        If utReader.GetValue(9) = 1 Then
                            bJudge = False
                        ElseIf utReader.GetValue(9) = 2 Then
                            bJudge = True
                        Else
                            bJudge = True
                        End If
                        strMsg = g_ClsOther.GasNameAndUnitStr(GasName, strGasName, Value, Num)
                    End If
                    ' On the first row for a cradle, any item left for it by an earlier refresh is
                    ' dropped, and a new item is started only if this row failed. No changes only
                    ' when an item is added. So if the first row passed, the next failing row of
                    ' the same cradle still takes this branch and creates the item.
                    If strSerNo <> No Then
                        i = 0
                        ' The index moves on only when nothing was removed, because RemoveAt
                        ' shifts later items down. i is the same variable as I, since VB names
                        ' ignore case.
                        Do While i <= lvwBump.Items.Count - 1
                            If lvwBump.Items(i).SubItems(0).Text = strSerNo Then
                                lvwBump.Items.RemoveAt(i)
                            Else
                                i = i + 1
                            End If
                        Loop
                        If bJudge = False Then
                            utChangeItem = lvwBump.Items.Add(strSerNo)
                            utChangeItem.SubItems.Add(Serial)
                            utChangeItem.SubItems.Add(strUserID)
                            utChangeItem.SubItems.Add(CStr(sDate))
                            No = strSerNo
                        End If
                    Else
                        ' For a further failure on the same cradle, the message already at subitem
                        ' 3 is prefixed to the new one and then removed, so the combined text can
                        ' be re-inserted. Example: gas 1 failed with A and gas 4 with B, giving
                        ' "A, B".
                        If bJudge = False Then
                            strMsg = utChangeItem.SubItems(3).Text & ", " & strMsg
                            utChangeItem.SubItems.Remove(utChangeItem.SubItems(3))
                        End If
                    End If
                    ' Inserting at 3 puts the message between user and date, so each item reads
                    ' cradle, serial, user, message, date. lvw_ItemActivate reads the date from
                    ' subitem 4.
                    If bJudge = False Then
                        utSub = New ListViewItem.ListViewSubItem
                        utSub.Text = strMsg
                        utChangeItem.SubItems.Insert(3, utSub)
                    End If
                Loop
                utReader.Close()
                lvwBump.EndUpdate()

                ' Width -2 is the ListView setting that auto-sizes each column using its header.
                For iStr = 0 To lvwBump.Columns.Count - 1
                    lvwBump.Columns(iStr).Width = -2
                Next

                ' bump test cap error
                Dim bCapError As Boolean = False
                Dim utCradleX As BaseCradle
                Dim utDevX As BaseDevice
                ' If any selected docked device has bit &H40 set in its cradle's SubStatusValue,
                ' bCapError is set. That turns the banner red even when no failure rows were
                ' listed.
                For Each utCradleX In g_Cradles
                    utDevX = utCradleX.Device
                    If utDevX IsNot Nothing Then
                        If utDevX.IsSelected = True Then
                            If (utDevX.Cradle.SubStatusValue And &H40) = &H40 Then
                                bCapError = True
                            End If
                        End If
                    End If
                Next

                With lblBump
                    ' Red banner with the retest hint when a failure was listed or the cap flag is
                    ' set; otherwise a green banner, with the list and hint hidden. lblHintCal is
                    ' shared by all sections, so its final state follows the last section
                    ' refreshed.
                    If lvwBump.Items.Count > 0 Or bCapError = True Then
                        lblBump.Text = g_ClsAppMessage.GetMessage("String178").ToUpper
                        lblBump.ForeColor = SystemColors.HighlightText
                        lblBump.BackColor = Color.Red
                        lblHintCal.Text = "Please check gas cylinder and all connections, then perform the Bump Test again."
                        lblHintCal.Visible = True
                        lvwBump.Visible = True
                    Else
                        lblBump.Text = g_ClsAppMessage.GetMessage("String169").ToUpper
                        lblBump.ForeColor = SystemColors.HighlightText
                        lblBump.BackColor = Color.LawnGreen
                        lvwBump.Visible = False
                        lblHintCal.Visible = False
                    End If
                End With
            ElseIf ResultType = 1 Then

                pnlCal.Visible = True

                lvwCal.BeginUpdate()

                ' Builds the same union as the bump section, over CHISTORY keyed on CAL_DATE_PC,
                ' with column 9 now AFTER_CAL.
                SQLwhere = ""
                SQLstr = ""
                '20081021 센서별로 얻는다
                For I = 1 To 6
                    SQLstr = SQLstr & SQLwhere
                    SQLstr = SQLstr & "SELECT"
                    SQLstr = SQLstr & " CRADLE,"
                    SQLstr = SQLstr & " SERIALNO,"
                    SQLstr = SQLstr & " USERID,"
                    SQLstr = SQLstr & " CAL_DATE_PC,"
                    SQLstr = SQLstr & " GAS" & I & "NAME AS SENSOR ,"
                    SQLstr = SQLstr & " GAS" & I & "FULL AS FULLSCALE ,"
                    SQLstr = SQLstr & " GAS" & I & "DESIT AS DIGIT ,"
                    SQLstr = SQLstr & " GAS" & I & "POINT AS POINT ,"
                    SQLstr = SQLstr & " GAS" & I & "UNIT AS UNIT ,"
                    SQLstr = SQLstr & " GAS" & I & "AFTER AS AFTER_CAL ,"
                    SQLstr = SQLstr & I & " AS GASNO"
                    SQLstr = SQLstr & " FROM CHISTORY"

                    SQLstr = SQLstr & " WHERE CAL_DATE_PC = " & _
                     "(SELECT MAX(CAL_DATE_PC) FROM CHISTORY WHERE CAL_DATE_PC " & _
                                       "<> " & OleDbCon.Val2SqlStr(#12/31/1899#) & " ) "

                    SQLstr = SQLstr & " AND PROCESS_ERR = " & 0
                    ' Sensors whose BEFORE column equals -101 are left out of the result.
                    SQLstr = SQLstr & " AND GAS" & I & "BEFORE <> " & -101
                    SQLwhere = " UNION ALL "
                Next
                SQLstr = SQLstr & SQLwhere
                SQLstr = SQLstr & "SELECT"
                SQLstr = SQLstr & " CRADLE,"
                SQLstr = SQLstr & " SERIALNO,"
                SQLstr = SQLstr & " USERID,"
                SQLstr = SQLstr & " CAL_DATE_PC,"
                SQLstr = SQLstr & " PROCESS_ERR AS SENSOR,"
                SQLstr = SQLstr & " '' AS FULLSCALE,"
                SQLstr = SQLstr & " '' AS DIGIT ,"
                SQLstr = SQLstr & " '' AS POINT ,"
                SQLstr = SQLstr & " '' AS UNIT ,"
                SQLstr = SQLstr & " '' AS AFTER_CAL ,"
                SQLstr = SQLstr & "  0 AS GASNO"
                SQLstr = SQLstr & " FROM CHISTORY"
                SQLstr = SQLstr & " WHERE CAL_DATE_PC = " & _
                "(SELECT MAX(CAL_DATE_PC) FROM CHISTORY WHERE CAL_DATE_PC " & _
                                  "<> " & OleDbCon.Val2SqlStr(#12/31/1899#) & " ) "
                ' Adds one process-error row per cradle with a negative PROCESS_ERR in the newest
                ' calibration, with GASNO 0 as before.
                SQLstr = SQLstr & " AND PROCESS_ERR < 0 "
                SQLstr = SQLstr & "ORDER BY CRADLE,GASNO"

                utReader = OleDbCon.SelectSql(SQLstr)
                No = CStr(-1)
                Do While utReader.Read
                    strSerNo = utReader.GetValue(0)
                    sDate = utReader.GetValue(3)
                    Judge = utReader.GetValue(10)
                    Serial = utReader.GetValue(1)
                    strUserID = utReader.GetValue(2)
                    GasName = utReader.GetValue(4)
                    If Judge <> 0 Then
                        strGasName = utReader.GetValue(8)
                        utDevice = g_Cradles.DeviceBySerialNo(Serial)
                        If utDevice Is Nothing Then
                            Value = utReader.GetValue(5)
                        Else
                            utResult43 = utDevice.Cradle.BravaniaResult
                            Value = utResult43.Gas(Judge - 1).Concentration
                        End If
                        Num = utReader.GetValue(7)
                    Else
                        strGasName = ""
                        Value = 0
                        Num = 0
                    End If
                    If Judge = 0 Then
                        bJudge = False
                        Select Case GasName
                            Case CommErrType.INSUFFICIENT_FLOW_ERROR
                                strMsg = "INSUFFICIENT FLOW"
                            Case CommErrType.COMMUNICATION_ERROR
                                strMsg = "COMMUNICATION ERROR"
                            Case CommErrType.ZERO_CALIBRATION_ERROR
                                strMsg = "ZERO CALIBRATION FAIL"
                            Case CommErrType.CAP_FAIL_SELFTEST_ERROR
                                strMsg = "CAP ERROR"
                            Case Else
                                strMsg = "SYSTEM ERROR"
                        End Select
                    Else
                        ' AFTER_CAL below -101 counts as a failed calibration and is listed; -101
                        ' and above counts as passed. Example: -150 is listed, -101 is not.
                        If utReader.GetValue(9) < -101 Then
                            bJudge = False
                        Else
                            bJudge = True
                        End If
                        strMsg = g_ClsOther.GasNameAndUnitStr(GasName, strGasName, Value, Num)
                    End If
                    ' Groups rows per cradle exactly as the bump loop does: items are keyed on
                    ' cradle and failures for one cradle are joined with ", " at subitem 3.
                    If strSerNo <> No Then
                        i = 0
                        Do While i <= lvwCal.Items.Count - 1
                            If lvwCal.Items(i).SubItems(0).Text = strSerNo Then
                                lvwCal.Items.RemoveAt(i)
                            Else
                                i = i + 1
                            End If
                        Loop
                        If bJudge = False Then
                            utChangeItem = lvwCal.Items.Add(strSerNo)
                            utChangeItem.SubItems.Add(Serial)
                            utChangeItem.SubItems.Add(strUserID)
                            utChangeItem.SubItems.Add(CStr(sDate))
                            No = strSerNo
                        End If
                    Else
                        If bJudge = False Then
                            strMsg = utChangeItem.SubItems(3).Text & ", " & strMsg
                            utChangeItem.SubItems.Remove(utChangeItem.SubItems(3))
                        End If
                    End If
                    If bJudge = False Then
                        utSub = New ListViewItem.ListViewSubItem
                        utSub.Text = strMsg
                        utChangeItem.SubItems.Insert(3, utSub)
                    End If
                Loop
                utReader.Close()
                lvwCal.EndUpdate()

                For iStr = 0 To lvwCal.Columns.Count - 1
                    lvwCal.Columns(iStr).Width = -2
                Next

                ' cap error
                Dim bCapError As Boolean = False
                Dim utCradleX As BaseCradle
                Dim utDevX As BaseDevice
                ' Runs the same selected-device check of bit &H40 as the bump section, so a
                ' flagged cradle forces the red calibration banner.
                For Each utCradleX In g_Cradles
                    utDevX = utCradleX.Device
                    If utDevX IsNot Nothing Then
                        If utDevX.IsSelected = True Then
                            If (utDevX.Cradle.SubStatusValue And &H40) = &H40 Then
                                bCapError = True
                            End If
                        End If
                    End If
                Next

                With lblCal
                    If lvwCal.Items.Count > 0 Or bCapError = True Then
                        lblCal.Text = g_ClsAppMessage.GetMessage("String179").ToUpper
                        lblCal.ForeColor = SystemColors.HighlightText
                        lblCal.BackColor = Color.Red
                        lvwCal.Visible = True
                        ' Sets the calibration hint text in the same shared label the bump section
                        ' uses.
                        lblHintCal.Text = "Please check gas cylinder and all connections, then perform the Calibration again."
                        lblHintCal.Visible = True
                    Else
                        lblCal.Text = g_ClsAppMessage.GetMessage("String170").ToUpper
                        lblCal.ForeColor = SystemColors.HighlightText
                        lblCal.BackColor = Color.LawnGreen
                        lvwCal.Visible = False
                        lblHintCal.Visible = False
                    End If
                End With
            ElseIf ResultType = 2 Then

                pnlAlarm.Visible = True

                lvwAlarm.BeginUpdate()

                ' Alarm checks need no per-sensor union: each row carries LIGHT, BUZZER and
                ' VIBRATION results for one cradle from the newest DATE_PC.
                SQLstr = ""
                SQLstr = SQLstr & "SELECT"
                SQLstr = SQLstr & " CRADLE,"
                SQLstr = SQLstr & " SERIALNO,"
                SQLstr = SQLstr & " USERID,"
                SQLstr = SQLstr & " DATE_PC,"
                SQLstr = SQLstr & " LIGHT,"
                SQLstr = SQLstr & " BUZZER,"
                SQLstr = SQLstr & " VIBRATION"
                SQLstr = SQLstr & " FROM ALARM_CHECK"
                SQLstr = SQLstr & " WHERE DATE_PC = " & _
                "(SELECT MAX(DATE_PC) FROM ALARM_CHECK WHERE DATE_PC " & _
                "<> " & OleDbCon.Val2SqlStr(#12/31/1899#) & " ) "

                SQLstr = SQLstr & " ORDER BY CRADLE"

                utReader = OleDbCon.SelectSql(SQLstr)

                No = CStr(-1)

                Do While utReader.Read
                    strSerNo = utReader.GetValue(0)
                    Serial = utReader.GetValue(1)
                    strUserID = utReader.GetValue(2)
                    sDate = utReader.GetValue(3)
                    ' VIBRATION (6), LIGHT (4) and BUZZER (5) each add their name when 0 or
                    ' CAP(name) when 2; other values add nothing. Parts are joined with "/" in
                    ' that order. Example: vibration 0, light 1, buzzer 2 gives
                    ' "VIBRATION/CAP(BUZZER)".
                    strMsg = ""
                    If utReader.GetValue(6) = 0 Then
                        strMsg = "VIBRATION"
                    ElseIf utReader.GetValue(6) = 2 Then
                        strMsg = "CAP(VIBRATION)"
                    End If
                    If utReader.GetValue(4) = 0 Then
                        If strMsg <> "" Then strMsg = strMsg & "/"
                        strMsg = strMsg & "LIGHT"
                    ElseIf utReader.GetValue(4) = 2 Then
                        If strMsg <> "" Then strMsg = strMsg & "/"
                        strMsg = strMsg & "CAP(LIGHT)"
                    End If
                    If utReader.GetValue(5) = 0 Then
                        If strMsg <> "" Then strMsg = strMsg & "/"
                        strMsg = strMsg & "BUZZER"
                    ElseIf utReader.GetValue(5) = 2 Then
                        If strMsg <> "" Then strMsg = strMsg & "/"
                        strMsg = strMsg & "CAP(BUZZER)"
                    End If
                    ' Only cradles with at least one part are listed. Subitems are added in the
                    ' same cradle, serial, user, message, date order as the other lists.
                    If strMsg <> "" Then
                        utChangeItem = lvwAlarm.Items.Add(strSerNo)
                        utChangeItem.SubItems.Add(Serial)
                        utChangeItem.SubItems.Add(strUserID)
                        utChangeItem.SubItems.Add(strMsg)
                        utChangeItem.SubItems.Add(CStr(sDate))
                    End If
                Loop
                utReader.Close()
                lvwAlarm.EndUpdate()

                For iStr = 0 To lvwAlarm.Columns.Count - 1
                    lvwAlarm.Columns(iStr).Width = -2
                Next

                With lblAlarm
                    ' The alarm banner depends only on listed rows and always hides the shared
                    ' hint label.
                    If lvwAlarm.Items.Count > 0 Then
                        lblAlarm.Text = g_ClsAppMessage.GetMessage("String522").ToUpper
                        lblAlarm.ForeColor = SystemColors.HighlightText
                        lblAlarm.BackColor = Color.Red
                        lblHintCal.Visible = False
                        lvwAlarm.Visible = True
                    Else
                        lblAlarm.Text = g_ClsAppMessage.GetMessage("String521").ToUpper
                        lblAlarm.ForeColor = SystemColors.HighlightText
                        lblAlarm.BackColor = Color.LawnGreen
                        lvwAlarm.Visible = False
                        lblHintCal.Visible = False
                    End If
                End With
            End If

        Catch ex As Exception
            ' Failures are only written to the application log; the user sees no message from this
            ' method.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)

        Finally
            If OleDbCon IsNot Nothing Then
                OleDbCon.Disconnect()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Swaps ForeColor and BackColor on the control passed in. obj is late-bound, so the properties
    ''' are resolved at run time; calling it twice restores the original colors.
    ''' </summary>
    Private Sub inverse(ByVal obj As Object)

        Dim newBackColor As Color = CType(obj.ForeColor, Color)
        Dim newForeColor As Color = CType(obj.BackColor, Color)

        obj.ForeColor = newForeColor
        obj.BackColor = newBackColor

    End Sub

    Private Sub tmrInverse_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tmrInverse.Tick

        ' Labels on hidden panels are inverted too, so all three stay in step however many
        ' sections are shown.
        inverse(lblCal)
        inverse(lblBump)
        inverse(lblAlarm)

    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnOK.Click

        Dim strMsg As String
        Dim bValue As Boolean

        Try


            ' Leaving a non-standby state needs confirmation. Cancel exits, but the Finally block
            ' below still runs.
            If g_MainForm.Status <> frmMain.EnumStatus.STANDBY Then
                strMsg = g_ClsAppMessage.GetMessage("Message572")
                If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If

            ' Disables the button and suspends COM checking with COMCheckControl(False) while the
            ' main form is reset. A False return aborts with Message576.
            btnOK.Enabled = False
            bValue = g_MainForm.COMCheckControl(False)
            If bValue = False Then
                strMsg = g_ClsAppMessage.GetMessage("Message576")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If
            ' Clears the result display through the first cradle in g_Cradles before the main
            ' form's device list is refreshed.
            g_Cradles(0).ClearResultDisp()

            g_MainForm.RefreshDeviceListStatus()
            ' Returns the main form's colors to Control and re-enables its commands in FREE_MODE.
            g_MainForm.pnlCommand.BackColor = SystemColors.Control
            g_MainForm.BackColor = SystemColors.Control
            g_MainForm.CommandEnable(frmMain.enumCommandMode.FREE_MODE)

            ' Closes and disposes this form; the Finally block still runs afterwards.
            Me.Close()
            g_MainForm.MinimizeBox = True
            Me.Dispose()

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' Unexpected errors are logged and the user sees the generic Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            ' Runs on every exit, including the Cancel and Message576 paths. So
            ' COMCheckControl(True) is called even when COMCheckControl(False) never ran or
            ' returned False.
            btnOK.Enabled = True
            bValue = g_MainForm.COMCheckControl(True)
            If bValue = False Then
                strMsg = g_ClsAppMessage.GetMessage("Message576")
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Handles column clicks for all three lists. sender is late-bound, so the same code drives
    ''' whichever ListView was clicked.
    ''' </summary>
    Private Sub lvwCal_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
        Handles lvwCal.ColumnClick, lvwBump.ColumnClick, lvwAlarm.ColumnClick
        Dim strMsg As String
        Try
            'Set the ListView column number that is to be clicked 
            sender.BeginUpdate()

            ' The current sorter is indexed by the clicked column to read its Comparer.SortOrder,
            ' which is negated with Not. That value and the column go to m_Comp.Sorter, and the
            ' result becomes the sender's sorter before Sort runs. The cast to Comparer holds for
            ' each list because Load installed a Comparer on all three.
            sender.ListViewItemSorter = _
               m_Comp.Sorter(e.Column, Not CType(CType(sender.ListViewItemSorter, Comparer)(e.Column), Comparer.SortOrder))

            'the Lisview do sort.
            sender.Sort()
            sender.EndUpdate()
        Catch utEx As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, utEx.Message & ControlChars.NewLine & utEx.StackTrace)

            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub lvw_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    lvwBump.ItemActivate, lvwCal.ItemActivate, lvwAlarm.ItemActivate

        Dim utfrmLog As frmLog
        Dim utForms() As Form
        Dim strCradleNo As String
        Dim intI As Integer
        Dim bExist As Boolean
        Dim sDate As DateTime
        Dim strRemark As String

        Try

            'Find A Exist Form
            bExist = False
            ' Uses the first frmLog found among the main form's owned forms. After Exit For, intI
            ' keeps the index where the search stopped.
            utForms = g_MainForm.OwnedForms
            For intI = 0 To utForms.GetUpperBound(0)
                If TypeOf (utForms(intI)) Is frmLog Then
                    bExist = True
                    Exit For
                End If
            Next

            'It should not exists than Create New
            If bExist = False Then
                ' A new log form is made owned by the main form so the search above finds it on
                ' the next activation.
                utfrmLog = New frmLog(frmLog.enumWhereFrom.RESULT, "")
                g_MainForm.AddOwnedForm(utfrmLog)
                utfrmLog.Show()
            Else
                utfrmLog = CType(utForms(intI), frmLog)
                ' A reused form is reset to the RESULT origin with an empty serial filter. It is
                ' then restored if minimized, or brought forward otherwise.
                utfrmLog.whereFrom = frmLog.enumWhereFrom.RESULT

                utfrmLog.SerialNo = ""
                utfrmLog.Visible = True
                If utfrmLog.WindowState = FormWindowState.Minimized Then
                    utfrmLog.WindowState = FormWindowState.Normal
                Else
                    utfrmLog.Activate()
                End If
            End If

            ' Subitem 1 holds the serial number and subitem 4 the date in all three lists. CDate
            ' parses the text that CStr(sDate) wrote during refresh, so both depend on the same
            ' culture settings.
            strCradleNo = CStr(sender.SelectedItems(0).SubItems(1).Text)
            sDate = CDate(sender.SelectedItems(0).SubItems(4).Text)

            ' The list's Name chooses the remark passed to SelectCalTestLog; any list other than
            ' lvwBump or lvwCal is treated as the alarm list.
            If sender.Name = "lvwBump" Then
                strRemark = g_ClsAppMessage.GetMessage("String064")
            ElseIf sender.Name = "lvwCal" Then
                strRemark = g_ClsAppMessage.GetMessage("String063")
            Else
                strRemark = g_ClsAppMessage.GetMessage("String234")
            End If

            utfrmLog.SelectCalTestLog(strCradleNo, strRemark, sDate)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Dim strMsg As String
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub frmStatus_Closed(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Closed

        ' Relies on Owner having been set when the form was shown. It removes this form from the
        ' owner's OwnedForms so the owner no longer holds it.
        Me.Owner.RemoveOwnedForm(Me)

    End Sub

    Private Sub frmStatus_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles MyBase.MouseMove

        ' Any mouse movement over the form sets the global g_ConfirmExist flag to True.
        g_ConfirmExist = True
    End Sub

End Class
