' Polls the master controller's status for each cradle and turns it into the form's shared Status
' and into device objects for each cradle. StatusCheck handles one cradle index per call. It
' parses that cradle's hex status codes and moves Status between BUMP, BRAVANIA_DOWNLOAD and
' STANDBY. It also collects results once cancelled work has finished, and it creates or deletes
' the device object when a device is docked or removed. When a new device is read, StatusCheck
' sets bits in its PendingAutoFlag, and AutoDownload then walks all cradles to act on bit 1 (queue
' a download) and bit 2 (start a bump). g_Cradles(0) acts as master for every cradle: its
' MasterControler holds all the status strings, and its settings drive auto download and auto
' bump.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Method"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Detect Status of All SDMs
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub StatusCheck(ByVal i As Integer)
        ' Any exception is written to the application log with its stack trace and then swallowed,
        ' so a failed poll does not stop later calls.
        Try
            Dim a As Integer
            Dim s1, s2 As Short
            Dim blnDownload, blnStandby As Boolean
            Dim strTemp As String
            Dim olddate As Date
            ' Both status strings must be present, since an empty string for this index would make
            ' the CInt parsing below fail.
            If g_Cradles(0).MasterControler.Status.LocalStatus(i) = "" Then Exit Sub
            If g_Cradles(0).MasterControler.Status.SubStatus(i) = "" Then Exit Sub

            ' The status arrives as hex digits without a prefix, so "&H" is prepended for CInt:
            ' for example, "1A" becomes 26. The code acts only when the value differs from the
            ' stored one, so the state handling below runs once per transition.
            If g_Cradles(i).CradleStatus <> CInt("&H" & g_Cradles(0).MasterControler.Status.LocalStatus(i)) Then
                g_Cradles(i).Changed = True
                g_Cradles(i).CradleStatus = "&H" & g_Cradles(0).MasterControler.Status.LocalStatus(i)
                If Status <> EnumStatus.CANCEL Then
                    ' A cradle reporting BumpTest while it has a device moves the whole form into
                    ' BUMP. The Status <> BUMP check keeps a second cradle in BumpTest from
                    ' resetting the start time and repeating the UI update.
                    If Status <> EnumStatus.BUMP AndAlso g_Cradles(i).Device IsNot Nothing AndAlso g_Cradles(i).SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.BumpTest Then
                        g_Cradles(i).Device.Control = BaseDevice.EnumControl.BumpStandby
                        Status = EnumStatus.BUMP
                        m_ProcStartTime = Now
                        s1 = 1
                        ' Invoke runs BackProcess_ui on the thread that owns the form and waits
                        ' for it to finish.
                        Invoke(New DelegateShort(AddressOf BackProcess_ui), s1)
                        StatusButtonText(2)
                    ElseIf g_Cradles(i).Device Is Nothing AndAlso g_Cradles(i).SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.Download Then
                        Status = EnumStatus.BRAVANIA_DOWNLOAD
                        s2 = 1
                        Invoke(New DelegateShort(AddressOf BackProcess_ui), s2)
                    ElseIf Status = EnumStatus.BRAVANIA_DOWNLOAD Then
                        ' The download is cancelled only once no cradle at all reports Download; a
                        ' single cradle still downloading keeps the form in BRAVANIA_DOWNLOAD.
                        blnDownload = True
                        For a = 0 To g_Cradles.Count - 1
                            If g_Cradles(a).SimpleStatus = BaseCradle.EnumBRAVANIASimpleStatus.Download Then blnDownload = False
                        Next a
                        If blnDownload Then
                            ' The cast is reached only when the model is "BRAVANIA-6000", because
                            ' AndAlso skips it otherwise; only a fast download that was started is
                            ' cancelled the fast way.
                            If g_Cradles(0).Model = "BRAVANIA-6000" AndAlso CType(g_Cradles(0), CradleGX6000).isStartDownloadFast Then
                                CType(g_Cradles(0), CradleGX6000).CancelDownloadFast(g_Cradles(0).m_Slaves)
                            Else
                                g_Cradles(0).CancelDownload(g_Cradles(0).m_Slaves)
                            End If
                            Status = EnumStatus.STANDBY
                            CommandEnable(0)
                        End If
                    End If
                Else
                    ' Status is CANCEL here. The form returns to STANDBY only after every cradle
                    ' has left all three cancel states.
                    blnStandby = True
                    For a = 0 To g_Cradles.Count - 1
                        If g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.AlarmCheckCancel Then
                            blnStandby = False
                        ElseIf g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.BumpTestCancel Then
                            blnStandby = False
                        ElseIf g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.CalCancel Then
                            blnStandby = False
                        End If
                    Next a
                    If blnStandby Then
                        Status = EnumStatus.STANDBY
                        ' m_NeedResult selects the operation that was under way. Only that
                        ' operation's result routine runs, and only devices parked in its matching
                        ' standby state are returned to Standby.
                        If m_NeedResult = EnumStatus.BUMP Then
                            BumpResult()
                            For a = 0 To g_Cradles.Count - 1
                                If Not g_Cradles(a).Device Is Nothing Then
                                    If g_Cradles(a).Device.Status = BaseDevice.EnumControl.BumpStandby Then
                                        g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                        g_Cradles(a).Device.Control = BaseDevice.EnumControl.Standby
                                    End If
                                End If
                            Next
                        ElseIf m_NeedResult = EnumStatus.CALIBRATION Then
                            CalResult()
                            For a = 0 To g_Cradles.Count - 1
                                If Not g_Cradles(a).Device Is Nothing Then
                                    If g_Cradles(a).Device.Status = BaseDevice.EnumControl.CalibrationStandby Then
                                        g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                        g_Cradles(a).Device.Control = BaseDevice.EnumControl.Standby
                                    End If
                                End If
                            Next
                        ElseIf m_NeedResult = EnumStatus.ALARMCHECK Then
                            AlarmResult()
                            For a = 0 To g_Cradles.Count - 1
                                If Not g_Cradles(a).Device Is Nothing Then
                                    If g_Cradles(a).Device.Status = BaseDevice.EnumControl.AlarmCheckStandby Then
                                        g_Cradles(a).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                                        g_Cradles(a).Device.Control = BaseDevice.EnumControl.Standby
                                    End If
                                End If
                            Next
                        End If
                        If g_AutoProcessIn Then
                            g_AutoProcessIn = False
                        End If
                    End If
                End If
            End If
            ' The sub status is parsed with the same "&H" prefix and stored, marking the cradle as
            ' changed only when the value differs.
            If g_Cradles(i).SubStatusValue <> CInt("&H" & g_Cradles(0).MasterControler.Status.SubStatus(i)) Then
                g_Cradles(i).Changed = True
                g_Cradles(i).SubStatusValue = CInt("&H" & g_Cradles(0).MasterControler.Status.SubStatus(i))
            End If
            ' In STANDBY, a cradle with no device object whose status is neither GetParameter,
            ' Download nor NoDevice has a newly docked device, and that device is read here.
            If Status = EnumStatus.STANDBY And g_Cradles(i).Device Is Nothing Then
                If g_Cradles(i).CradleStatus <> BaseCradle.EnumBRAVANIAStatus.GetParameter And g_Cradles(i).CradleStatus <> BaseCradle.EnumBRAVANIAStatus.Download Then
                    If g_Cradles(i).CradleStatus <> BaseCradle.EnumBRAVANIAStatus.NoDevice Then
                        ' The cradle's model string picks the device class; any model other than
                        ' "BRAVANIA-6000" gets CX5.
                        If g_Cradles(i).Model = "BRAVANIA-6000" Then g_Cradles(i).Device = New GX6000 Else g_Cradles(i).Device = New CX5
                        g_Cradles(i).Device.Cradle = g_Cradles(i)
                        g_Cradles(i).Device.SerialNo = g_Cradles(0).MasterControler.Status.SerialNo(i)
                        ' Control and cradle status stay at Download/PCcontrol only while
                        ' Prepare_read runs, then both return to Standby.
                        g_Cradles(i).Device.Control = BaseDevice.EnumControl.Download
                        g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol
                        g_Cradles(i).Device.Prepare_read()

                        g_Cradles(i).Changed = True
                        g_Cradles(i).Device.Control = BaseDevice.EnumControl.Standby
                        g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.Standby
                        ' The flag is cleared before CheckBumpAndCalibrationDate, which receives
                        ' the device and may set bits. The bits 4, 2 and 1 below are then added on
                        ' top.
                        g_Cradles(i).Device.PendingAutoFlag = 0

                        g_AutoProcessIn = False
                        CheckBumpAndCalibrationDate(g_Cradles(i).Device)
                        ' Bits are added only while the flag is below 8. Bit 4 is added once the
                        ' auto process time has passed. Otherwise bit 2 is added for auto bump,
                        ' but only when there is a single cradle.
                        If g_Cradles(i).Device.PendingAutoFlag < 8 Then
                            If g_AutoProcessTime < Now Then
                                g_AutoProcessIn = True
                                g_Cradles(i).Device.PendingAutoFlag += 4
                            ElseIf g_Cradles(0).AutoBump = 1 And g_Cradles.Count = 1 Then
                                g_Cradles(i).Device.PendingAutoFlag += 2
                            End If

                        End If

                        If g_Cradles(0).AutoDownload > 0 Then
                            olddate = g_Cradles(i).Device.getLastLoadDate(g_Cradles(i).Device.SerialNo, g_Cradles(i).Device.Station, g_Cradles(i).Device.User)
                            ' An AutoDownload setting of 1 downloads on every docking. Any other
                            ' positive value downloads only when the last load date plus
                            ' DownloadCycle days is already past; for example, a load 10 days ago
                            ' with a cycle of 7 qualifies.
                            If g_Cradles(0).AutoDownload = 1 OrElse olddate.AddDays(g_Cradles(0).DownloadCycle) < Now Then
                                g_Cradles(i).Device.PendingAutoFlag += 1
                                AutoDownload()
                            End If
                        End If

                    End If
                End If
            Else
                ' NoDevice while a device object still exists means the device was removed. The
                ' cradle's objects are deleted by the device's serial number, and clearJunk is
                ' then called with the same serial.
                If g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.NoDevice And Not g_Cradles(i).Device Is Nothing Then
                    strTemp = g_Cradles(i).Device.SerialNo
                    g_Cradles(i).Delete_object(strTemp)
                    g_Cradles(i).Changed = True
                    clearJunk(strTemp)
                End If

                ' Every other poll made in STANDBY runs AutoDownload again, which acts on whatever
                ' flags the devices currently hold.
                If Status = EnumStatus.STANDBY Then
                    AutoDownload()
                End If
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Collects download requests from all cradles into one Download call. The mask has one
    ''' character per slave, and slave N sets position N to "1": SlaveNo 3 gives "00" &amp; "1"
    ''' &amp; "0000000" = "0010000000".
    ''' </summary>
    Public Sub AutoDownload()
        Dim i As Integer
        Dim strAuto As String = "0000000000"
        For i = 0 To g_Cradles.Count - 1
            If Not g_Cradles(i).Device Is Nothing Then
                If (g_Cradles(i).Device.PendingAutoFlag And 1) <> 0 Then
                    g_Cradles(i).Device.Control = BaseDevice.EnumControl.Download
                    g_Cradles(i).CradleStatus = BaseCradle.EnumBRAVANIAStatus.PCcontrol

                    strAuto = Mid(strAuto, 1, g_Cradles(i).SlaveNo - 1) & "1" & Mid(strAuto, g_Cradles(i).SlaveNo + 1)
                End If
                ' StartBump(1) is called once for each cradle that has bit 2 set, not once
                ' overall.
                If (g_Cradles(i).Device.PendingAutoFlag And 2) <> 0 Then
                    StartBump(1)
                End If
            End If
            ' A short sleep and DoEvents between cradles keep the form's message loop running
            ' while the loop proceeds.
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next
        ' Download is called only if at least one slave was marked in the mask.
        If strAuto <> "0000000000" Then
            Download(strAuto)
        End If
    End Sub

#End Region



End Class
