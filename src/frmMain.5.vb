' Rebuilds the device list on the main form from the latest stored record of each GX-6000 and CX-5
' instrument, combined with the live state of the cradles in g_Cradles. One Access query unions a
' GX-6000 branch and a CX-5 branch, each joining the chosen IDS row to its PARAM settings. Each
' result row becomes a ListViewItem whose image, status text and background colour come from the
' matching docked device, the bump and calibration history, and the reminder settings. Cradles
' whose slave number matched no row are then added as cradle-only items. Afterwards the list is
' sorted, the earlier selection is restored by serial number and column widths are reset, all
' inside one BeginUpdate/EndUpdate pair.
Imports System.Data.OleDb
Imports DockingPC2.General
Imports DockingPC2.General.mdlGeneral
Imports DockingPC2.mdlCalibrationStation


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "デバイス一覧リフレッシュ"
    ''' <summary>
    ''' Works in three phases that must stay in this order. First it captures the selected serial
    ''' numbers, before Items.Clear discards them. Then it rebuilds the items while the database
    ''' connection is open. Finally it sorts and restores the selection once every item exists. Any
    ''' exception in these phases is written to the log and reported through one error dialog; it is
    ''' not passed to the caller.
    ''' </summary>
    Public Sub RefreshDeviceList_()
        ' Records whether BeginUpdate has been called, so the Catch block calls EndUpdate only
        ' when it is needed and the ListView is not left with redrawing suspended.
        Dim bUpdating As Boolean = False
        Try
            Dim selected As New ArrayList
            Dim i As Integer
            Dim selectedSerialNo As String

            ' 選択中の項目のシリアル番号を取得
            For i = 0 To Me.lvwDevice.SelectedIndices.Count - 1 Step 1
                ' Saves the text of the serial-number column, found through chdSerialNo.Index
                ' rather than a fixed position, so the same devices can be selected again after
                ' the list is rebuilt and re-sorted.
                selected.Add(Me.lvwDevice.SelectedItems.Item(i).SubItems.Item(Me.chdSerialNo.Index).Text)
            Next

            ' Suspends redrawing while every item is removed and added again; the matching
            ' EndUpdate is at the end of the Try block or in the Catch block.
            Me.lvwDevice.BeginUpdate()
            bUpdating = True
            Me.lvwDevice.Items.Clear()
            Dim db As OleDbCon = Nothing
            Dim rs As System.Data.Common.DbDataReader
            Dim strSQL As String
            Dim strWhere As String
            Dim AlarmPattern As String
            Dim iRecord As Integer
            Dim bExpress As Boolean
            Dim intAttach As Short
            ' The i_*Col variables hold ordinals looked up once by column name, so the reader loop
            ' does not depend on the order of the SELECT list.
            Dim i_ModelCol As Integer
            Dim i_TypeCol As Integer
            Dim i_idCol As Integer
            Dim i_SerialNoCol As Integer
            Dim i_StationCol As Integer
            Dim i_UserCol As Integer
            Dim i_DateTimeCol As Integer
            Dim i_LoadDateCol As Integer
            Dim i_TrendCycleCol As Integer
            Dim i_CradleSerialNoCol As Integer
            Dim i_ContrastCol As Integer
            Dim i_AutoZeroCol As Integer ' <--  part5
            Dim i_OxyAlarmTypeCol As Integer ' <--  part5
            Dim i_AlarmPatternCol As Integer ' <--  part5
            Dim i_AlarmPattern2ndCol As Integer ' <--  part5
            Dim i_CalRemainDayCol As Integer ' <--  part5
            Dim i_CalReminderCol As Integer ' <--  part5
            Dim i_CalLimitCol As Integer ' <--  part5
            Dim i_CalPastDueActCol As Integer ' <--  part5
            Dim i_BumpLimitAct As Integer ' <--  part5
            Dim i_OverwriteCol As Integer ' <--  part5
            Dim i_BacklightTimeCol As Integer ' <--  part5
            Dim i_LanguageCol As Integer ' <--  part5
            Dim i_IDDispCol As Integer ' <--  part5
            Dim i_LunchBreakCol As Integer ' <--  part5
            Dim i_AlarmSilenceCol As Integer ' <--  part5
            Dim i_DataLogClearCol As Integer ' <--  part5
            Dim i_LBModeCol As Integer ' <--  part5
            Dim i_BarHoleTimeCol As Integer ' <--  part7
            Dim i_ConfirmationBeepCol As Integer ' <--  part7
            Dim i_DateFormatCol As Integer ' <--  part7
            Dim itmAx As ListViewItem
            Dim cra As BaseCradle
            Dim dev As BaseDevice
            Dim strSlaveNo As String
            Dim commport As String
            Dim serialno As String
            Dim power As BaseCommunication.StructureCommandResponse9
            Dim cradleStatus As String
            Dim strStationUser As String
            Dim iAlarmType As String
            Dim leastCal As String
            Dim leastBump As String
            Dim AccDate As DateTime
            Dim msgText As String
            Dim iSkipped As Integer
            Dim f_HaveBadCal As Boolean

            db = Nothing

            Try
                strWhere = ""
                ' When only connected devices are wanted, builds an extra AND (...) clause with
                ' one OR-ed serial comparison per cradle that holds a device. Example: cradles
                ' holding A1 and B'2 give AND ( QD.SERIALNO = 'A1' OR QD.SERIALNO = 'B''2'), with
                ' the quote doubled by Replace.
                If Me.chkConnectedDevice.Checked Then
                    strWhere = strWhere & " AND ("
                    If g_Cradles.Count > 0 Then
                        ' bExpress stays True until the first serial is appended. It decides
                        ' whether an OR separator is needed and, after the loop, whether any
                        ' cradle held a device at all.
                        bExpress = True
                        For Each cra In g_Cradles
                            dev = cra.Device
                            If Not (dev Is Nothing) Then
                                If Not bExpress Then
                                    strWhere = strWhere & " OR"
                                Else
                                    bExpress = False
                                End If

                                strWhere = strWhere & " QD.SERIALNO = '" & Replace(dev.SerialNo, "'", "''") & "'"
                            End If
                        Next
                        ' No cradle held a device, so a literal comparison is inserted. This keeps
                        ' the parentheses from being empty, which would make the SQL invalid.
                        If bExpress Then
                            strWhere = strWhere & " QD.SERIALNO = 'DummyDummy'"
                        End If
                    Else
                        ' No cradles are attached at all, so the same literal comparison keeps the
                        ' clause syntactically valid.
                        strWhere = strWhere & " QD.SERIALNO = 'DummyDummyDummy'"
                    End If

                    strWhere = strWhere & ")"
                End If

                ' Opens the Access database at the configured data location. The Finally block
                ' below disconnects it even if the query or the reader loop throws.
                db = New OleDbCon(g_Setting.DataLocation, "<ACCESS_DB_PASSWORD>", 1000, 10)

                ' First branch of a UNION ALL, for GX-6000 rows joined to PARAM. Both branches
                ' must list the same number of columns in the same order, because the union takes
                ' its column names from this first SELECT.
                strSQL = "SELECT "
                strSQL = strSQL & "QD.ID,"
                strSQL = strSQL & "QD.TYPE,"
                strSQL = strSQL & "QD.MODEL,"
                strSQL = strSQL & "QD.SERIALNO,"
                strSQL = strSQL & "QD.STATION,"
                strSQL = strSQL & "QD.[USER],"
                strSQL = strSQL & "QD.DATE_TIME,"
                strSQL = strSQL & "QD.LOAD_DATE,"
                strSQL = strSQL & "QD.TREND_CYCLE,"
                strSQL = strSQL & "QD.CRADLE_SERIALNO,"

                ' part5
                strSQL = strSQL & "P.AUTO_ZERO,"
                strSQL = strSQL & "P.OXY_ALARM_TYPE,"
                strSQL = strSQL & "P.ALARM_PATTERN,"
                strSQL = strSQL & "P.CAL_REMINDER,"
                strSQL = strSQL & "P.CAL_LIMIT,"
                strSQL = strSQL & "P.CAL_PAST_DUE_ACT,"
                strSQL = strSQL & "P.BUMP_LIMIT,"
                strSQL = strSQL & "P.OVERWRITE,"
                strSQL = strSQL & "P.BACKLIGHT_TIME,"
                strSQL = strSQL & "P.ID_DISP,"
                strSQL = strSQL & "P.LUNCH_BREAK,"
                strSQL = strSQL & "P.ALARM_SILENCE, "
                strSQL = strSQL & "P.DATA_LOG_CLEAR, "
                strSQL = strSQL & "P.LBMODE, "
                strSQL = strSQL & "P.CONFIRMATION_BEEP, " ' part7
                strSQL = strSQL & "P.[LANGUAGE],"
                strSQL = strSQL & "P.CONTRAST,"
                strSQL = strSQL & "P.BARHOLE_TIME, "
                strSQL = strSQL & "P.DATE_FORMAT, " ' part7
                ' These -1 values fill the two CX-5-only columns so the column list lines up with
                ' the CX-5 branch. The -1 in CAL_REMAIN_DAY also sends GX-6000 rows to the
                ' date-based colouring further down.
                strSQL = strSQL & "-1 AS ALARM_PATTERN2ND, " ' part7
                strSQL = strSQL & "-1 AS CAL_REMAIN_DAY " ' part7
                ' part5

                strSQL = strSQL & " FROM IDS AS QD, "

                strSQL = strSQL & "  PARAM P,"
                ' Derived table IDS2 picks one IDS row per serial number. The inner QD2 finds each
                ' serial's latest LOAD_DATE, and MAX(ID) breaks ties when several rows share that
                ' date. Example: serial X with IDs 10 and 11 on its latest date and ID 12 on an
                ' earlier date yields ID 11.
                strSQL = strSQL & "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO "
                strSQL = strSQL & "  FROM IDS AS QD"
                strSQL = strSQL & "  INNER JOIN "
                strSQL = strSQL & "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 "
                strSQL = strSQL & "  ON (QD.LOAD_DATE = QD2.MAX_LOAD_DATE AND QD.SERIALNO = QD2.SERIALNO)"
                strSQL = strSQL & "  GROUP BY QD.SERIALNO) AS IDS2 "

                strSQL = strSQL & " WHERE "
                ' These old-style comma-join conditions tie QD and P to the ID chosen in IDS2, and
                ' the model condition limits this branch to GX-6000.
                strSQL = strSQL & "      IDS2.ID = QD.ID"
                strSQL = strSQL & "  AND IDS2.ID = P.ID"
                strSQL = strSQL & "  AND QD.MODEL = 'GX-6000' "
                ' The same connected-device filter is appended to both branches, because each
                ' WHERE clause applies only to its own SELECT in a union.
                strSQL = strSQL & strWhere
                ' change for GX-6000 only
                strSQL = strSQL & " UNION ALL "

                ' Second branch, for CX-5 rows, which are also joined to PARAM_CX5 to get the
                ' second alarm pattern and the remaining calibration days.
                strSQL = strSQL & "SELECT "
                strSQL = strSQL & "QD.ID,"
                strSQL = strSQL & "QD.TYPE,"
                strSQL = strSQL & "QD.MODEL,"
                strSQL = strSQL & "QD.SERIALNO,"
                strSQL = strSQL & "QD.STATION,"
                strSQL = strSQL & "QD.[USER],"
                strSQL = strSQL & "QD.DATE_TIME,"
                strSQL = strSQL & "QD.LOAD_DATE,"
                strSQL = strSQL & "QD.TREND_CYCLE,"
                strSQL = strSQL & "QD.CRADLE_SERIALNO,"

                ' part5
                strSQL = strSQL & "P.AUTO_ZERO,"
                strSQL = strSQL & "P.OXY_ALARM_TYPE,"
                strSQL = strSQL & "P.ALARM_PATTERN,"
                strSQL = strSQL & "P.CAL_REMINDER,"
                strSQL = strSQL & "P.CAL_LIMIT,"
                strSQL = strSQL & "P.CAL_PAST_DUE_ACT,"
                strSQL = strSQL & "P.BUMP_LIMIT,"
                strSQL = strSQL & "P.OVERWRITE,"
                strSQL = strSQL & "P.BACKLIGHT_TIME,"
                strSQL = strSQL & "P.ID_DISP,"
                strSQL = strSQL & "P.LUNCH_BREAK,"
                strSQL = strSQL & "P.ALARM_SILENCE, "
                strSQL = strSQL & "P.DATA_LOG_CLEAR, "
                strSQL = strSQL & "P.LBMODE, "
                strSQL = strSQL & "P.CONFIRMATION_BEEP, " ' part7
                strSQL = strSQL & "P.[LANGUAGE],"
                strSQL = strSQL & "P.CONTRAST,"
                strSQL = strSQL & "P.BARHOLE_TIME, "
                strSQL = strSQL & "P.DATE_FORMAT, " ' part7
                strSQL = strSQL & "P5.ALARM_PATTERN2ND, " ' CX-5
                strSQL = strSQL & "P5.CAL_REMAIN_DAY " ' CX-5
                ' part5

                strSQL = strSQL & " FROM IDS AS QD, "

                ' change for CX-5
                strSQL = strSQL & "  PARAM P, PARAM_CX5 P5,"
                strSQL = strSQL & "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO "
                strSQL = strSQL & "  FROM IDS AS QD"
                strSQL = strSQL & "  INNER JOIN "
                strSQL = strSQL & "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 "
                strSQL = strSQL & "  ON (QD.LOAD_DATE = QD2.MAX_LOAD_DATE AND QD.SERIALNO = QD2.SERIALNO)"
                strSQL = strSQL & "  GROUP BY QD.SERIALNO) AS IDS2 "

                strSQL = strSQL & " WHERE "
                strSQL = strSQL & "      IDS2.ID = QD.ID"
                strSQL = strSQL & "  AND IDS2.ID = P.ID"
                ' This is an inner join, so a CX-5 record with no PARAM_CX5 row of the same ID
                ' does not appear in the list.
                strSQL = strSQL & "  AND IDS2.ID = P5.ID"
                strSQL = strSQL & "  AND QD.MODEL = 'CX-5' "
                strSQL = strSQL & strWhere
                ' This ORDER BY sorts the combined result of both branches, not only the CX-5
                ' branch.
                strSQL = strSQL & " ORDER BY SERIALNO ASC"
                ' change for CX-5

                rs = db.SelectSql(strSQL)

                ' GetOrdinal throws when a name is absent, so renaming an alias in either SELECT
                ' makes the whole refresh fail into the Catch block.
                i_ModelCol = rs.GetOrdinal("MODEL")
                i_TypeCol = rs.GetOrdinal("TYPE")
                i_idCol = rs.GetOrdinal("ID")
                i_SerialNoCol = rs.GetOrdinal("SERIALNO")
                i_StationCol = rs.GetOrdinal("STATION")
                ' The bracketed [USER] in the SQL comes back under the plain name USER.
                i_UserCol = rs.GetOrdinal("USER")
                i_DateTimeCol = rs.GetOrdinal("DATE_TIME")
                i_LoadDateCol = rs.GetOrdinal("LOAD_DATE")
                i_TrendCycleCol = rs.GetOrdinal("TREND_CYCLE")
                i_CradleSerialNoCol = rs.GetOrdinal("CRADLE_SERIALNO")
                i_ContrastCol = rs.GetOrdinal("CONTRAST")

                ' part5
                i_AutoZeroCol = rs.GetOrdinal("AUTO_ZERO")
                i_OxyAlarmTypeCol = rs.GetOrdinal("OXY_ALARM_TYPE")
                i_AlarmPatternCol = rs.GetOrdinal("ALARM_PATTERN")
                i_AlarmPattern2ndCol = rs.GetOrdinal("ALARM_PATTERN2ND")
                i_CalRemainDayCol = rs.GetOrdinal("CAL_REMAIN_DAY")
                i_CalReminderCol = rs.GetOrdinal("CAL_REMINDER")
                i_CalLimitCol = rs.GetOrdinal("CAL_LIMIT")
                i_CalPastDueActCol = rs.GetOrdinal("CAL_PAST_DUE_ACT")
                i_BumpLimitAct = rs.GetOrdinal("BUMP_LIMIT")
                i_OverwriteCol = rs.GetOrdinal("OVERWRITE")
                i_BacklightTimeCol = rs.GetOrdinal("BACKLIGHT_TIME")
                i_LanguageCol = rs.GetOrdinal("LANGUAGE")
                i_IDDispCol = rs.GetOrdinal("ID_DISP")
                i_LunchBreakCol = rs.GetOrdinal("LUNCH_BREAK")
                i_AlarmSilenceCol = rs.GetOrdinal("ALARM_SILENCE")
                i_DataLogClearCol = rs.GetOrdinal("DATA_LOG_CLEAR") 'part5
                i_LBModeCol = rs.GetOrdinal("LBMODE")
                i_BarHoleTimeCol = rs.GetOrdinal("BARHOLE_TIME")
                i_ConfirmationBeepCol = rs.GetOrdinal("CONFIRMATION_BEEP") 'part7
                i_DateFormatCol = rs.GetOrdinal("DATE_FORMAT") 'part7
                ' part5

                msgText = ""

                itmAx = Nothing

                Dim strCradleSerialNos As String

                ' strCradleSerialNos collects, comma-terminated, the padded slave number of each
                ' cradle whose device matched a row. The cradle-only pass after the loop reads it.
                strCradleSerialNos = ""
                cradleStatus = ""
                strStationUser = ""

                Do While rs.Read()

                    ' A row with a null serial number produces no list item. The loop over its
                    ' fields only keeps, in strStationUser, the index and text of the last
                    ' non-null field.
                    If rs.GetValue(i_SerialNoCol) Is System.DBNull.Value Then

                        For i = 0 To rs.FieldCount - 1
                            If Not rs.GetValue(i) Is System.DBNull.Value Then
                                strStationUser = i & " " & CStr(rs.GetValue(i))
                            End If
                        Next

                    Else
                        ' Looks up a docked device by the stored serial number. Nothing means the
                        ' instrument has a record but is not currently in a cradle, and '----' is
                        ' then shown for slave number and port.
                        dev = g_Cradles.DeviceBySerialNo(rs.GetValue(i_SerialNoCol))

                        If Not dev Is Nothing Then
                            commport = dev.Cradle.CommPort
                            power = dev.Cradle.SerialNumber
                            serialno = Trim(power.Read)
                            ' Slave numbers are trimmed and left-padded to two characters, so '3'
                            ' becomes ' 3'. This matches the padding used when the cradle-only
                            ' pass compares them.
                            strSlaveNo = Trim(dev.Cradle.SlaveNo).PadLeft(2, " "c)
                            cradleStatus = GetStatusStr(dev.Cradle)
                            strCradleSerialNos = strCradleSerialNos & strSlaveNo & ","
                        Else
                            strSlaveNo = "----"
                            commport = "----"
                            serialno = "----"
                            cradleStatus = ""
                        End If

                        If Not dev Is Nothing Then
                            ' Chooses the ImageList index from the cradle model and its status. PC
                            ' and CAL states each have their own image; any other state on a
                            ' BRAVANIA-6000 depends on the GX6000 LifeWarning flag.
                            If dev.Cradle.Model = "BRAVANIA-6000" Then
                                If dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_PC Then
                                    itmAx = New ListViewItem(commport, 5)
                                ElseIf dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_CAL Then
                                    itmAx = New ListViewItem(commport, 4)
                                Else
                                    ' The CType assumes an BRAVANIA-6000 cradle holds a GX6000. Any
                                    ' other device type raises InvalidCastException, which the
                                    ' outer Catch handles, ending the refresh.
                                    If CType(dev, GX6000).LifeWarning Then
                                        itmAx = New ListViewItem(commport, 12)
                                    Else
                                        itmAx = New ListViewItem(commport, 3)
                                    End If
                                End If
                            ElseIf dev.Cradle.Model = "BRAVANIA-5" Then
                                If dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_PC Then
                                    itmAx = New ListViewItem(commport, 11)
                                ElseIf dev.Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_CAL Then
                                    itmAx = New ListViewItem(commport, 10)
                                Else
                                    itmAx = New ListViewItem(commport, 9)
                                End If
                            End If
                        Else
                            ' Without a docked device, the image depends only on the stored model
                            ' and the item starts with empty text.
                            If rs.GetValue(i_ModelCol) = "GX-6000" Then
                                itmAx = New ListViewItem("", 2)
                            ElseIf rs.GetValue(i_ModelCol) = "CX-5" Then
                                itmAx = New ListViewItem("", 8)
                            End If
                        End If

                        ' bump/cal date
                        AccDate = LeastBumpDate(rs.GetValue(i_SerialNoCol))
                        ' The code treats the 1900 sentinel as meaning no date was found, and in
                        ' that case falls back to the calibration date or leaves the cell blank.
                        If AccDate <> #1/1/1900# Then
                            leastBump = Format(AccDate.AddDays(rs.GetValue(i_BumpLimitAct)), "Short Date")
                        Else
                            AccDate = LeastCalDate(rs.GetValue(i_SerialNoCol))
                            If AccDate <> #1/1/1900# Then
                                leastBump = Format(AccDate.AddDays(rs.GetValue(i_BumpLimitAct)), "Short Date")
                            Else
                                leastBump = ""
                            End If
                        End If
                        ' The calibration due date is the last calibration date plus CAL_LIMIT
                        ' days. The same string drives the orange/red colouring of non-CX-5 rows
                        ' below.
                        AccDate = LeastCalDate(rs.GetValue(i_SerialNoCol))
                        If AccDate <> #1/1/1900# Then
                            leastCal = Format(AccDate.AddDays(rs.GetValue(i_CalLimitCol)), "Short Date")
                        Else
                            leastCal = ""
                        End If
                        ' bump/cal date

                        If Not rs.IsDBNull(i_OxyAlarmTypeCol) Then
                            ' Maps the stored oxygen alarm type: 1 becomes L-LL, 0 becomes L-H and
                            ' any other value becomes H-HH. A null shows '-'.
                            If rs.GetValue(i_OxyAlarmTypeCol) = 1 Then
                                iAlarmType = "L-LL"
                            ElseIf rs.GetValue(i_OxyAlarmTypeCol) = 0 Then
                                iAlarmType = "L-H"
                            Else
                                iAlarmType = "H-HH"
                            End If
                        Else
                            iAlarmType = "-"
                        End If

                        ' alarmpattern add 2nd alpha
                        If Not rs.IsDBNull(i_AlarmPatternCol) Then
                            AlarmPattern = g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_AlarmPatternCol))
                            ' CX-5 rows show two patterns joined by a slash, the second coming
                            ' from PARAM_CX5. GX-6000 rows show only the first, so their -1 filler
                            ' in this column is never read.
                            If rs.GetValue(i_ModelCol) = "CX-5" Then
                                AlarmPattern &= "/" & g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_AlarmPattern2ndCol))
                            End If
                        Else
                            AlarmPattern = ""
                        End If

                        If Not rs.IsDBNull(i_CalPastDueActCol) Then
                            ' Codes 0 to 2 select a localized message through g_ClsAppMessage for
                            ' the past-due action column.
                            Select Case CInt(rs.GetValue(i_CalPastDueActCol))
                                Case 0
                                    msgText = g_ClsAppMessage.GetMessage("String221")
                                Case 1
                                    msgText = g_ClsAppMessage.GetMessage("String222")
                                Case 2
                                    msgText = g_ClsAppMessage.GetMessage("String223")
                            End Select
                        Else
                            msgText = ""
                        End If

                        If Not (dev Is Nothing) Then
                            ' Set when the docked cradle is in any of the bump or calibration
                            ' simple states.
                            If dev.Cradle.SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.BumpStandby Or _
                               dev.Cradle.SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.BumpTest Or _
                               dev.Cradle.SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.CalStandby Or _
                               dev.Cradle.SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.Calibration Then
                                f_HaveBadCal = True
                            End If
                        End If

                        With itmAx
                            ' The display text joins the bracketed slave number, the cradle status
                            ' and, on a new line, the serial number.
                            .Text = "[" & strSlaveNo & "] " & cradleStatus & vbCrLf & rs.GetValue(i_SerialNoCol)
                            ' SubItems are added by position, so they must follow the column order
                            ' of lvwDevice. Adding or removing a column means updating every
                            ' branch that builds items, including the cradle-only items after the
                            ' loop.
                            .SubItems.Add(strSlaveNo)
                            .SubItems.Add(rs.GetValue(i_SerialNoCol))
                            .SubItems.Add(commport)

                            Select Case rs.GetValue(i_ModelCol)
                                Case "GX-6000"
                                    .SubItems.Add("GX-6000")
                                    Exit Select
                                Case "CX-5"
                                    .SubItems.Add("CX-5")
                                    Exit Select
                                Case Else
                                    .SubItems.Add("???")
                            End Select
                            ' Left empty for device rows; the cradle status already appears in the
                            ' item text.
                            .SubItems.Add("")
                            .SubItems.Add(rs.GetValue(i_StationCol))
                            .SubItems.Add(rs.GetValue(i_UserCol))
                            .SubItems.Add(Format(rs.GetValue(i_DateTimeCol), "G"))
                            .SubItems.Add(leastBump)
                            .SubItems.Add(leastCal)
                            .SubItems.Add(rs.GetValue(i_CalLimitCol))
                            ' Records of TYPE -1 get only dash cells. Any other type gets the
                            ' model-specific parameter columns, followed by load date, type and
                            ' record ID.
                            If rs.GetValue(i_TypeCol) <> -1 Then
                                ' CX-5 change for 8 columns
                                .SubItems.Add(iAlarmType)
                                ' part5 add AlarmPattern
                                If rs.GetValue(i_ModelCol) = "GX-6000" Then
                                    .SubItems.Add(AlarmPattern)
                                    .SubItems.Add(rs.GetValue(i_TrendCycleCol))
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_IDDispCol)))
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_CalReminderCol)))
                                    .SubItems.Add(msgText)
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_LunchBreakCol)))
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_AlarmSilenceCol)))
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_OverwriteCol)))
                                    ' part5 start
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_DataLogClearCol)))
                                    .SubItems.Add(rs.GetValue(i_ContrastCol)) 'GX-6000 only
                                    .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(rs.GetValue(i_BacklightTimeCol)))
                                    Dim szLanguage As String = ""
                                    ' Language codes 0 to 8 map to names; any other code leaves
                                    ' the cell empty.
                                    Select Case rs.GetValue(i_LanguageCol)
                                        Case 0
                                            szLanguage = "ENGLISH"
                                        Case 1
                                            szLanguage = "JAPANESE"
                                        Case 2
                                            szLanguage = "SPANISH"
                                        Case 3
                                            szLanguage = "GERMAN"
                                        Case 4
                                            szLanguage = "FRENCH"
                                        Case 5
                                            szLanguage = "PORTUGUESE"
                                        Case 6
                                            szLanguage = "RUSSIAN"
                                        Case 7
                                            szLanguage = "KOREAN"
                                        Case 8
                                            szLanguage = "ITALIAN"
                                        Case Else

                                    End Select
                                    .SubItems.Add(szLanguage)
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_AutoZeroCol)))
                                    Dim szLbMode As String = ""
                                    ' Codes 0 to 3 map to the leak-check/bar-hole mode names; any
                                    ' other code leaves the cell empty.
                                    Select Case rs.GetValue(i_LBModeCol)
                                        Case 0
                                            szLbMode = "OFF"
                                        Case 1
                                            szLbMode = "LEAK CHECK ONLY"
                                        Case 2
                                            szLbMode = "BAR HOLE ONLY"
                                        Case 3
                                            szLbMode = "BH & LC"
                                        Case Else
                                    End Select
                                    .SubItems.Add(szLbMode)
                                    .SubItems.Add(rs.GetValue(i_BarHoleTimeCol))
                                    ' part7 start
                                    .SubItems.Add(IIf(rs.GetValue(i_ConfirmationBeepCol) = 0, "OFF", "ON"))
                                    Dim szDateFormat As String = ""
                                    ' Codes 0 to 2 map to a date layout; any other code leaves the
                                    ' cell empty.
                                    Select Case rs.GetValue(i_DateFormatCol)
                                        Case 0
                                            szDateFormat = "DD/MM/YYYY"
                                        Case 1
                                            szDateFormat = "MM/DD/YYYY"
                                        Case 2
                                            szDateFormat = "YYYY/MM/DD"
                                        Case Else
                                    End Select
                                    .SubItems.Add(szDateFormat)
                                    ' part7 end
                                ElseIf rs.GetValue(i_ModelCol) = "CX-5" Then
                                    ' CX-5 uses the same column positions as GX-6000 but shows '-'
                                    ' for settings it does not display. This keeps the load date,
                                    ' type and ID columns in the same place for both models.
                                    .SubItems.Add(AlarmPattern)
                                    .SubItems.Add(rs.GetValue(i_TrendCycleCol))
                                    .SubItems.Add("-")
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_CalReminderCol)))
                                    .SubItems.Add(msgText)
                                    .SubItems.Add("-")
                                    .SubItems.Add("-")
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_OverwriteCol)))
                                    .SubItems.Add("-")
                                    .SubItems.Add("-")
                                    .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(rs.GetValue(i_BacklightTimeCol)))
                                    .SubItems.Add("-")
                                    .SubItems.Add(g_ClsStringHandler.Bool2OnOff(rs.GetValue(i_AutoZeroCol)))
                                    .SubItems.Add("-")
                                    .SubItems.Add("-")
                                    .SubItems.Add("-")
                                    .SubItems.Add("-")
                                End If
                                ' part5 end

                                .SubItems.Add(Format(rs.GetValue(i_LoadDateCol), "G"))
                                .SubItems.Add(rs.GetValue(i_TypeCol))

                                iRecord = rs.GetValue(i_idCol)
                                .SubItems.Add(CStr(iRecord))
                            Else
                                ' part5 -3
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                                .SubItems.Add("-")
                            End If

                            ' 再校正通知日
                            Dim reCalHour As Short = 0
                            ' The notice period comes from the application settings when no cradle
                            ' is attached, and otherwise from the first cradle. Both colouring
                            ' rules below use it as a number of days.
                            If g_Cradles.Count = 0 Then
                                reCalHour = g_Setting.ReCalibrationNotice
                            Else
                                reCalHour = g_Cradles(0).CalNoticeBefore
                            End If

                            Dim CalDay As Integer = -1

                            ' CAL_REMAIN_DAY is -1 for GX-6000 rows. A null or non-numeric value
                            ' also leaves CalDay at -1, which sends the row to the date-based
                            ' rule.
                            If IsNumeric(rs.GetValue(i_CalRemainDayCol)) Then
                                CalDay = CInt(rs.GetValue(i_CalRemainDayCol))
                            End If

                            ' CX-5 rule: the row turns orange when the remaining days are within
                            ' the notice period and red at zero. The red test runs second, so it
                            ' overrides orange. Example: with notice 7, 3 days left gives orange
                            ' and 0 days left gives red.
                            If rs.GetValue(i_ModelCol) = "CX-5" AndAlso CalDay >= 0 Then
                                Try
                                    If CalDay <= reCalHour Then
                                        itmAx.BackColor = System.Drawing.Color.Orange
                                    End If
                                    If CalDay = 0 Then
                                        itmAx.BackColor = System.Drawing.Color.Red
                                    End If
                                Catch ex As Exception
                                End Try
                            Else
                                If leastCal <> "" Then
                                    Try
                                        ' Date rule: the row turns orange from the notice period
                                        ' before the due date and red once the due date has
                                        ' passed, red again overriding orange. Example: with
                                        ' notice 30 and a due date on day 31, the row is orange
                                        ' after day 1 and red after day 31. A string CDate cannot
                                        ' parse leaves the colour unchanged.
                                        If Now > CDate(leastCal).AddDays(-reCalHour) Then
                                            itmAx.BackColor = System.Drawing.Color.Orange
                                        End If

                                        If Now > CDate(leastCal) Then
                                            itmAx.BackColor = System.Drawing.Color.Red
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End With

                        Me.lvwDevice.Items.Add(itmAx)
                        Me.lvwDevice.Refresh()
                    End If

                Loop

                ' The reader is closed before the cradle-only pass; the connection stays open
                ' until the Finally block.
                rs.Close()

                ' Adds an item for each attached cradle whose padded slave number was not recorded
                ' in the reader loop, such as an empty cradle or one whose device had no matching
                ' row. Putting a comma in front of the list and searching for ,NN, avoids partial
                ' matches: for ' 3,12,' the text searched is ', 3,12,', which contains ',12,' but
                ' not ', 2,'.
                For intAttach = 1 To g_Cradles.Count
                    If InStr("," & strCradleSerialNos, "," & Trim(g_Cradles(intAttach - 1).SlaveNo).PadLeft(2, " "c) & ",") = 0 Then

                        ' The image index depends on the cradle model and on whether the cradle is
                        ' in PC status.
                        If g_Cradles(intAttach - 1).Model = "BRAVANIA-6000" Then
                            If g_Cradles(intAttach - 1).CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_PC Then
                                itmAx = New ListViewItem("", 1)
                            Else
                                itmAx = New ListViewItem("", 0)
                            End If
                        Else
                            If g_Cradles(intAttach - 1).Model = "BRAVANIA-5" Then
                                If g_Cradles(intAttach - 1).CradleStatus = BaseCradle.EnumBRAVANIAStatus.ISDM_STATUS_PC Then
                                    itmAx = New ListViewItem("", 7)
                                Else
                                    itmAx = New ListViewItem("", 6)
                                End If
                            End If
                        End If

                        With itmAx
                            ' Cradle-only items use the unpadded slave number in their text, fill
                            ' the model and status columns from the cradle itself, and put dashes
                            ' in the remaining cells.
                            .Text = "[" & g_Cradles(intAttach - 1).SlaveNo & "]"
                            .SubItems.Add(g_Cradles(intAttach - 1).SlaveNo)
                            .SubItems.Add("-")
                            .SubItems.Add(g_Cradles(intAttach - 1).CommPort)
                            .SubItems.Add(g_Cradles(intAttach - 1).Model)
                            .SubItems.Add(GetStatusStr(g_Cradles(intAttach - 1)))
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-") ' part5 GX-6000 only
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                        End With
                        ' part5 end

                        Me.lvwDevice.Items.Add(itmAx)

                    End If
                Next
            Finally
                ' Runs whether or not the query succeeded, so the connection is released before
                ' sorting or before the Catch block shows its dialog.
                If Not db Is Nothing Then
                    db.Disconnect()
                    db = Nothing
                End If
            End Try

            RefreshDeviceListStatus()

            'ソート
            Me.lvwDevice.Sorting = SortOrder.Ascending
            Me.lvwDevice.AutoArrange = True

            ' Sorting runs only after both the device items and the cradle-only items exist, so it
            ' reorders the combined list.
            Me.lvwDevice.Sort()

            '以前選択されていた項目を再選択
            Dim lvwSelected As ListViewItem

            ' Marks as selected every item whose serial-number cell equals one of the saved
            ' values. If several items share that text, all of them are selected.
            For Each lvwSelected In Me.lvwDevice.Items
                For i = 1 To selected.Count
                    If selected.Item(i - 1) = lvwSelected.SubItems.Item(chdSerialNo.Index).Text Then
                        lvwSelected.Selected = True
                        Exit For
                    End If
                Next
            Next

            selected = Nothing

            'デバイス一覧の機器名称欄を非表示にする
            Me.lvwDevice.Columns(0).Width = 0

            'lvwはみ出し寸法調整
            For iSkipped = 1 To Me.lvwDevice.Columns.Count - 1
                'デバイス一覧のカラム幅を自動調整
                Me.lvwDevice.Columns(iSkipped).Width = -2
            Next
            ' Closes the update begun before the items were cleared. bUpdating is cleared right
            ' after, so the Catch block does not call EndUpdate a second time.
            Me.lvwDevice.EndUpdate()
            bUpdating = False
            Me.lvwDevice.Refresh()
            Cursor.Current = Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' EndUpdate is called here only when BeginUpdate has run and its EndUpdate has not yet
            ' been reached.
            If bUpdating Then
                Me.lvwDevice.EndUpdate()
            End If
            ' The full message and stack trace go to the release log; the user sees only the
            ' generic Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msgError As String
            msgError = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msgError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region
End Class
