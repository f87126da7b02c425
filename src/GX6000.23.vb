Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingPC2.General

Partial Public Class GX6000
    Inherits BaseDevice

    ' Alarm and auto-cal values are read and written with the full point format.
    Private IsAddFormat As Boolean = True

    'バンプ/校正成功後の自動スタート (0 = bump, 1 = calibration; -1 = not read)
    Private m_InitialGo() As Integer = New Integer() {-1, -1}
    'センサライフ警告 per sensor from the last calibration result (-1 unknown, 0 OK, 1 warning)
    Private m_LifeWarn() As Short = New Short() {-101, -101, -101, -101, -101, -101}

#Region "Initial go"

    ''' <summary>
    ''' Automatic start after a successful bump test (index 0) or calibration (index 1). -1 until
    ''' InitialGoRead succeeds.
    ''' </summary>
    Public ReadOnly Property InitialGo(ByVal idx As Integer) As Integer
        Get
            Return m_InitialGo(idx)
        End Get
    End Property

    ''' <summary>
    ''' "IG" read: the reply holds the bump flag at 10 and the calibration flag at 12 ("b,c").
    ''' </summary>
    Public Function InitialGoRead() As Integer
        Try
            m_InitialGo(0) = -1
            m_InitialGo(1) = -1
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr("IG", "R", "", EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            m_InitialGo(0) = CInt(rec.Substring(10, 1))
            m_InitialGo(1) = CInt(rec.Substring(12, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' "IG" write of both flags ("b,c"); repeated until the echo matches, else -5.
    ''' </summary>
    Public Function InitialGoWrite(ByVal bump As Integer, ByVal cal As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim dat As String = CStr(bump) & "," & CStr(cal)
            Dim rec As String = ""
            Dim RESULT As Integer
            Dim Index As Integer = 1
            Do
                RESULT = MakeCmdStrAndSendCmdStr("IG", "W", dat, EOT, rec, 19)
                If (RESULT <> 0) Then Return RESULT
                If dat = rec.Substring(10, dat.Length) Then Exit Do
                If Index > mdlCalibrationStation.g_Setting.MaxRetry Then Return -5
                Index = Index + 1
            Loop

            m_InitialGo(0) = CInt(rec.Substring(10, 1))
            m_InitialGo(1) = CInt(rec.Substring(12, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "センサライフ警告"

    ''' <summary>
    ''' Sensor life warning display on (1) or off (0); -1 until SensorLifeWarningRead succeeds.
    ''' </summary>
    Public ReadOnly Property SensorLifeWarning() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_SensorLifeWarning
        End Get
    End Property

    ''' <summary>
    ''' "LW" read: one digit at 10.
    ''' </summary>
    Public Function SensorLifeWarningRead() As Integer
        Try
            m_SensorLifeWarning.Read = -1
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr("LW", "R", "", EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            m_SensorLifeWarning.Read = CInt(rec.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' "LW" write of one digit; the echo at 10 is stored.
    ''' </summary>
    Public Function SensorLifeWarningWrite(ByVal dat As Integer) As Integer
        Try
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr("LW", "W", CStr(dat), EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            m_SensorLifeWarning.Read = CInt(rec.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' "LS" read: the detailed sensor status, one comma-separated field per sensor ("0" normal, "1"
    ''' life warning); a field of "*" (no sensor) is kept as -101.
    ''' </summary>
    Public Function LifeStatusRead() As Integer
        Try
            Dim i As Integer
            For i = 0 To m_LifeStatus.Length - 1
                m_LifeStatus(i) = -101
            Next
            'タイムアウト設定
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            Dim rec As String = ""
            Dim RESULT As Integer
            RESULT = MakeCmdStrAndSendCmdStr("LS", "R", "", EOT, rec, 19)
            If (RESULT <> 0) Then Return RESULT

            rec = Mid(rec, 11)
            rec = Mid(rec, 1, Len(rec) - 4)
            Dim sts() As String = Split(rec, ",")
            For i = 0 To SensorCmdCount - 1
                If i <= UBound(sts) AndAlso IsNumeric(sts(i)) Then
                    m_LifeStatus(i) = CShort(sts(i))
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Life warning of one sensor from the last calibration result (-1 unknown, 0 OK, 1 warning).
    ''' As the default property, gx(i) reads it too.
    ''' </summary>
    Default Public Shadows Property LifeWarn(ByVal idx As Integer) As Short
        Get
            Return m_LifeWarn(idx)
        End Get
        Set(ByVal value As Short)
            m_LifeWarn(idx) = value
        End Set
    End Property

    Public ReadOnly Property LifeWarning(ByVal idx As Integer) As Short
        Get
            Return m_LifeWarn(idx)
        End Get
    End Property

    ''' <summary>
    ''' True when any sensor has a life warning, from the last calibration or the status read.
    ''' </summary>
    Public ReadOnly Property LifeWarning() As Boolean
        Get
            Dim i As Integer
            For i = 0 To SensorCount - 1
                If m_LifeWarn(i) = 1 Or m_LifeStatus(i) = 1 Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property GasLifeWarning(ByVal idx As Integer) As Short
        Get
            Return LifeWarning(idx)
        End Get
    End Property

#End Region

    ' #004 Auto Compatibility Check
    Friend Overrides Function FactorRead() As Integer
        Dim ret As Integer
        Dim snsr() As String
        Dim i, ii As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr("GK", "R", "", Chr(4), RcvCmdStr, 19)
            If ret <> 0 Then
                Return ret
            End If
            RcvCmdStr = Mid(RcvCmdStr, 11)
            RcvCmdStr = Mid(RcvCmdStr, 1, Len(RcvCmdStr) - 4)
            snsr = Split(RcvCmdStr, ",")
            ' Only sensors 5 and 6 (indexes 4 and 5) have a second range, so only they have a
            ' factor; indexes 0 to 3 are -101.
            For i = 0 To 3
                m_factor(i) = -101
            Next
            For ii = 4 To 5
                If snsr(ii - 4) <> "********" Then
                    m_factor(ii) = Hex2Single(snsr(ii - 4))
                    m_factor(ii) = g_ClsOther.RealFc(m_factor(ii), m_Point.Read.Point(ii), m_Point.Read.Point_l(ii))
                Else
                    m_factor(ii) = -101
                End If
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Dim ret As Integer
        Dim RcvCmdStr As String = ""

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ret = MakeCmdStrAndSendCmdStr(cmd, "C", "", Chr(4), RcvCmdStr, 19)
            m_Complete.Ret = ret
            If ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
            m_Complete.Complete = False
            Return False
        End Try
    End Function

    Public Overrides Function UserPasswdRead() As Integer
        Return UserPasswordSetRead()
    End Function

    ''' <summary>
    ''' InsertCalHist writes the bump table when Sampling is 1, so a bump history is that insert
    ''' with the bump flag set.
    ''' </summary>
    Friend Overrides Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date, ByVal calDatePcStart As Date)
        GasBase.Sampling = 1
        InsertCalHist(logOleDB, cradle, calDatePc, calDatePcStart)
    End Sub

#Region "Log header"

    ''' <summary>
    ''' True when the header at st carries the second-range (Lo) flag &H40 in its fifth byte.
    ''' st is not moved.
    ''' </summary>
    Public Function LoHeader(ByVal vData() As Byte, ByRef st As Integer) As Boolean
        Try
            Return (vData(st + 4) And &H40) = &H40
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the header at st into tmpGasBase and tmpGasLists without moving the caller's st, and
    ''' returns 1 when the first record after it is a bump-test record (&H7n), else 0.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Integer
        Dim gidx As Integer
        Dim ii As Integer

        tmpGasBase.LogNo = CLng(vData(st + 2)) * 256 + CLng(vData(st + 3))
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        tmpGasBase.Interval = CLng(vData(st + 58)) * 256 + CLng(vData(st + 59))
        st += 60

        ' 24-byte channel blocks, as in SetHeader.
        Do
            Select Case vData(st)
                Case &H2 To &H7
                    gidx = vData(st) - &H2
                    tmpGasBase.Sampling = 0
                Case &H42 To &H47
                    gidx = vData(st) - &H42
                    tmpGasBase.Sampling = 1
                Case &H22 To &H27
                    gidx = vData(st) - &H22
                Case &H32 To &H37
                    gidx = vData(st) - &H32
                Case Else
                    Exit Do
            End Select
            tmpGasLists(gidx).Names = Trim(logStr(vData, st + 1, 9))
            ii = vData(st + 15)
            tmpGasLists(gidx).Points = ii And &HF
            tmpGasLists(gidx).Enabled = True
            st += 24
        Loop
        ' Oxygen block
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st += 13
        End If
        st += 1
        tmpGasBase.Dates = logDate(vData, st)
        st += 6
        tmpGasBase.LunchBreak = vData(st)
        st += 1
        ' 12-byte second-range blocks
        Do While vData(st) >= &HA And vData(st) <= &HF
            st += 12
        Loop

        ' Two bytes lie between the header and the first record.
        If vData(st + 2) >= &H70 Then
            GetHeader = 1
        Else
            GetHeader = 0
        End If
    End Function

#End Region

    ''' <summary>
    ''' Download logs: parses the .DAT flash image into the log database.
    ''' </summary>
    ''' <returns>status: 0 is success, otherwise fail</returns>
    Friend Overrides Function DownloadLogs(ByVal filename As String) As Integer
        Dim Msg As String
        Dim ret As Integer
        Dim DeviceID As Integer

        Dim oConn As General.OleDbCon = Nothing
        Try
            oConn = New General.OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            DeviceID = ID
            ' The same literal as CX5's, so downloads of both models run one at a time.
            SyncLock "<db-password>"

                Try
                    oConn.BeginTrans()

                    'Download Logs
                    ret = IntervalTrendFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    Else
                        Me.Downloaded = True
                    End If
                    ret = AlarmTrendFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = AlarmEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = TroubleEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = CalibrationHistoryFileRead("", #12/31/1899#, #12/31/1899#, oConn, filename, True)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = PowerOnOffEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = SettingEventFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If
                    ret = SnapShotFileRead(DeviceID, oConn, filename)
                    If ret <> 0 Then
                        Me.Downloaded = False
                    End If

                    oConn.CommitTrans()

                    If _
                        Me.Downloaded AndAlso _
                        Me.Status = BaseDevice.EnumControl.Download Then
                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(Me.SerialNo), "", "")
                        g_MainForm.WriteLogList(1, Msg)
                    End If

                Catch exThread As ThreadAbortException
                    'Do nothing

                Catch ex As Exception
                    g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                    oConn.RollbackTrans()
                    Me.Downloaded = False

                    Msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, Msg)

                    Return -9

                End Try
            End SyncLock
        Finally
            If Not oConn Is Nothing Then
                oConn.Disconnect()
                oConn = Nothing
            End If
        End Try

        Try
            'Update status's device
            Cradle.CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
            Control = BaseDevice.EnumControl.Standby
            g_MainForm.RefreshDeviceList()
            g_MainForm.CommandEnable(CmdID.Done)

        Catch ex As Exception
            g_AppLog.WriteLine(DockingPC2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Scans the interval area from the address getAdderss finds. Each header (EE EE, fifth byte
    ''' 00 or 40), its data block (EE EE then 4-byte records) and its trailer (EE EE, sensor codes
    ''' &H20-&H25 or &H60-&H65) make one interval, inserted when the next header or the end comes.
    ''' Returns 0 when done and -9 after logging and rolling back on an exception.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim FnTrd As Integer
        Dim vData() As Byte
        Dim ebase As Integer
        Dim esector As Integer
        Dim rec_type As Integer
        Dim sectLen As Integer

        Try
            logOleDB.Begin()
            getAdderss(fpath, ebase, esector, rec_type)

            If ebase = -1 Or rec_type = 0 Then
                logOleDB.RollbackSubTrans()
                Return 0
            End If
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
            sectLen = CInt(IntervalSectorSz)

            Dim bSpt As Long = ebase
            Dim pst As Integer = 0
            Dim prereadOk As Boolean = False
            Dim trayStoped As Boolean = True
            vData = getFlashDump(fno, bSpt, sectLen)
            Do
                System.Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
                If pst <= UBound(vData) - 4 AndAlso vData(pst) = &HEE AndAlso vData(pst + 1) = &HEE Then
                    Select Case vData(pst + 4)
                        Case 0, &H40
                            ' A new header closes the previous interval first.
                            If Not trayStoped Then
                                InsertInterval(logOleDB)
                                trayStoped = True
                            End If
                            ClearIntervalBuffer()
                            prereadOk = SetHeader(vData, pst, logOleDB, 0)
                            trayStoped = Not prereadOk

                        Case &H20 To &H25, &H60 To &H65
                            If prereadOk Then
                                SetTrailer(vData, pst, logOleDB)
                            Else
                                If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                    Exit Do
                                End If
                            End If
                            prereadOk = False

                        Case Else
                            If prereadOk Then
                                Dim trdPath As String
                                trdPath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & ValideName(GasBase.Names) & ".Das"
                                FnTrd = FreeFile()
                                FileOpen(FnTrd, trdPath, OpenMode.Binary, OpenAccess.ReadWrite)
                                Try
                                    ' Skips the EE EE marker, then reads records until the next
                                    ' marker, going on into the next sectors.
                                    pst += 2
                                    Do Until vData(pst) = &HEE And vData(pst + 1) = &HEE
                                        SetData(vData, pst, logOleDB, FnTrd)
                                        If pst > UBound(vData) Then
                                            If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                                Exit Do
                                            End If
                                        ElseIf vData(pst) = &HFF Then
                                            If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                                Exit Do
                                            End If
                                        End If
                                    Loop
                                Finally
                                    FileClose(FnTrd)
                                End Try
                            Else
                                If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                    Exit Do
                                End If
                            End If
                    End Select
                Else
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If
                End If

                If pst > UBound(vData) - 1 Then
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If
                ElseIf vData(pst) = &HFF Then
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If
                End If
            Loop
            ' The last interval has no following header to close it.
            If Not trayStoped Then
                InsertInterval(logOleDB)
            End If
            logOleDB.CommitSubTrans()

            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fno)
        End Try
    End Function

End Class
