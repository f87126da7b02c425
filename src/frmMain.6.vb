' Keeps the main form's device list view in step with live cradle state, opens a detail window for
' a selected device, and deletes the stored records of selected devices. The status refresh walks
' every list row and reads that row's serial and cradle columns. It resolves the device and cradle
' through the shared g_Cradles collection, then turns the cradle's numeric status into display
' text through g_ClsAppMessage. Detail windows are added as forms owned by this form, so the two
' lookup functions can find an open window by scanning OwnedForms rather than creating a second
' one. The refresh, the event handlers, the form opener and the delete routine each catch
' exceptions, write them to g_AppLog and show the generic Message000 error.
#Region " Imports "

Imports System.Data.OleDb
Imports DockingPC2.General
Imports DockingPC2.Dgram
Imports DockingPC2.Command

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Methods refreshing device list with status "

    ''' <summary>Refresh connect status of device and station.</summary>
    Public Sub RefreshDeviceListStatus()
        ' The list view must only be touched on the UI thread, so a call from another thread is
        ' marshalled through Invoke and waits for the underscore worker to finish there.
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf Me.RefreshDeviceListStatus_))
        Else
            Me.RefreshDeviceListStatus_()
        End If
    End Sub

    ''' <summary>
    ''' Reads each row's own text columns to find its device and cradle, then rewrites the status
    ''' column and the first column; rows whose device and cradle both resolve to Nothing are left
    ''' unchanged.
    ''' </summary>
    Public Sub RefreshDeviceListStatus_()
        Dim MessageStr As String
        Dim SlaveNoStr As String
        Dim SerialNoStr As String
        Dim CradleSerialNo As String
        Dim CommType As String
        Dim Device As BaseDevice
        Dim Cradle As BaseCradle
        Dim Status As String

        ' Tracks whether BeginUpdate is still unbalanced, so the Catch calls EndUpdate only when
        ' the normal path has not already done it; an unbalanced BeginUpdate would leave the list
        ' from repainting.
        Dim bUpdating As Boolean = False
        Try
            Me.lvwDevice.BeginUpdate()
            bUpdating = True
            ' The serial and cradle columns are matched as text, so a row only updates if that
            ' text equals the keys g_Cradles holds.
            For Each LVI As ListViewItem In Me.lvwDevice.Items

                ' company code + model code -- seperator "-" -- serial no
                SerialNoStr = LVI.SubItems(Me.chdSerialNo.Index).Text
                CradleSerialNo = LVI.SubItems(Me.chdCradleSno.Index).Text
                CommType = LVI.SubItems(Me.chdCOMM.Index).Text

                ' Get the selected device by command
                Device = g_Cradles.DeviceBySerialNo(SerialNoStr)
                ' A non-numeric cradle column, such as an empty one, means no cradle lookup is
                ' done and the row is treated as not docked.
                If IsNumeric(CradleSerialNo) = True Then
                    Cradle = g_Cradles.CradleBySlaveNo(CradleSerialNo)
                Else
                    Cradle = Nothing
                End If

                ' With a device but no cradle, GetStatusStr returns "" and the status column is
                ' blanked, while the first column keeps its previous text.
                If Not Device Is Nothing Then

                    ' Get string of device status
                    Status = GetStatusStr(Cradle)
                    LVI.SubItems(Me.chdStatus.Index).Text = Status

                    ' If the selected device not in a cradle, don't do nothing.
                    If Cradle Is Nothing Then Continue For
                    ' The slave number is padded to two characters so labels line up, e.g. slave 3
                    ' gives "[ 3] " followed by the status text, a new line and the serial number.
                    SlaveNoStr = CStr(Cradle.SlaveNo).PadLeft(2, " "c)

                    ' Display the cradle slave number and selected device status on list view item.
                    LVI.SubItems(0).Text = "[" + SlaveNoStr + "] " + Status + ControlChars.NewLine + SerialNoStr
                Else
                    ' With no device but a cradle, only the cradle is shown; it is looked up again
                    ' by the same slave number before its status is written.
                    If Not Cradle Is Nothing Then
                        ' Get Cradle by slaveNo object from global variable cradles.
                        Cradle = g_Cradles.CradleBySlaveNo(CradleSerialNo)

                        ' This second lookup returns the cradle by the same key, and only the
                        ' slave label and status are written, without a serial line.
                        If Not Cradle Is Nothing Then
                            ' Get string of cradle status
                            Status = GetStatusStr(Cradle)
                            LVI.SubItems(Me.chdStatus.Index).Text = Status

                            ' If the selected cradle not in a cradle, don't do nothing.
                            SlaveNoStr = CStr(Cradle.SlaveNo).PadLeft(2, " "c)

                            ' Display the cradle slave number and selected cradle status on list view item.
                            LVI.SubItems(0).Text = "[" + SlaveNoStr + "] " + Status
                        End If
                    End If
                End If
            Next

            ' A width of -2 tells the ListView to size the column to fit both its header and the
            ' longest status text just written.
            Me.lvwDevice.Columns(Me.chdStatus.Index).Width = -2
            ' EndUpdate comes before Refresh so the repaint happens once, after all rows have been
            ' rewritten.
            Me.lvwDevice.EndUpdate()
            bUpdating = False
            Me.lvwDevice.Refresh()

        Catch ex As Exception
            ' Only a failure that happens before EndUpdate still needs the update closed here.
            If bUpdating Then
                Me.lvwDevice.EndUpdate()
            End If
            ' The full stack trace goes to the log, while the user sees only the generic
            ' Message000 text.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            MessageStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MessageStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Get string of device status.</summary>
    Private Function GetStatusStr(ByVal cradle As BaseCradle) As String
        ' A row without a cradle has no status to show, so an empty string is returned and the
        ' status column is blanked.
        If cradle Is Nothing Then Return ""

        ' Each status byte maps to a fixed message key; the keys run from String301 upward in
        ' ascending code order, with the codes for keys 329 and 330 listed out of order, which
        ' does not matter because every Case value is distinct.
        Select Case cradle.CradleStatus
            ' Status 0 yields an empty string, the same text as an unknown code.
            Case 0
                ' ?:No communication
                Return ""

            Case &H10
                ' P:Power on
                Return g_ClsAppMessage.GetMessage("String301")

            Case &H20
                ' Y:Ready
                Return g_ClsAppMessage.GetMessage("String302")

            Case &H30
                Return g_ClsAppMessage.GetMessage("String303")

            Case &H40
                Return g_ClsAppMessage.GetMessage("String304")

            Case &H41  ' A
                Return g_ClsAppMessage.GetMessage("String305")

            Case &H42  ' B
                Return g_ClsAppMessage.GetMessage("String306")

            Case &H43  ' C
                Return g_ClsAppMessage.GetMessage("String307")

            Case &H44  ' D
                Return g_ClsAppMessage.GetMessage("String308")

            Case &H45  ' E
                Return g_ClsAppMessage.GetMessage("String309")

            Case &H46  ' F
                Return g_ClsAppMessage.GetMessage("String310")

            Case &H47  ' G
                Return g_ClsAppMessage.GetMessage("String311")

            Case &H48  ' H
                Return g_ClsAppMessage.GetMessage("String312")

            Case &H49  ' I
                Return g_ClsAppMessage.GetMessage("String313")

            Case &H4A  ' J
                Return g_ClsAppMessage.GetMessage("String314")

            Case &H4B  ' K
                Return g_ClsAppMessage.GetMessage("String315")

            Case &H4C  ' L
                Return g_ClsAppMessage.GetMessage("String316")

            Case &H51  ' Q ; 10200
                Return g_ClsAppMessage.GetMessage("String317")

            Case &H52  ' R ; 10200
                Return g_ClsAppMessage.GetMessage("String318")

            Case &H53  ' S ; 10200
                Return g_ClsAppMessage.GetMessage("String319")

            Case &H54  ' T ; 10200
                Return g_ClsAppMessage.GetMessage("String320")

            Case &H55  ' U ; 10200
                Return g_ClsAppMessage.GetMessage("String321")

            Case &H56  ' V ; 10200
                Return g_ClsAppMessage.GetMessage("String322")

            Case &H57  ' W ; 10200
                Return g_ClsAppMessage.GetMessage("String323")

            Case &H58  ' X ; 10200
                Return g_ClsAppMessage.GetMessage("String324")

            Case &H59  ' Y ; 10200
                Return g_ClsAppMessage.GetMessage("String325")

            Case &H5A  ' Z ; 10200
                Return g_ClsAppMessage.GetMessage("String326")

            Case &H5B  ' [ ; 10200
                Return g_ClsAppMessage.GetMessage("String327")

            Case &H5C  ' \ ; 10200
                Return g_ClsAppMessage.GetMessage("String328")

            Case &H4D  ' M ; 10200
                Return g_ClsAppMessage.GetMessage("String329")

            Case &H4E  ' N ; 10200
                Return g_ClsAppMessage.GetMessage("String330")

            Case &H60  ' `:Ready to upload
                Return g_ClsAppMessage.GetMessage("String331")

            Case &H70  ' p:Start device test
                Return g_ClsAppMessage.GetMessage("String332")

            Case &H71  ' q
                Return g_ClsAppMessage.GetMessage("String333")

            Case &H72  ' r
                Return g_ClsAppMessage.GetMessage("String334")

            Case &H73  ' s
                Return g_ClsAppMessage.GetMessage("String335")

            Case &H74  ' t
                Return g_ClsAppMessage.GetMessage("String336")

            Case &H75  ' u
                Return g_ClsAppMessage.GetMessage("String337")

            Case &H76  ' v
                Return g_ClsAppMessage.GetMessage("String338")

            Case &H77 ' w
                Return g_ClsAppMessage.GetMessage("String339")

            Case &H78  ' x
                Return g_ClsAppMessage.GetMessage("String340")

            Case &H79  ' y
                Return g_ClsAppMessage.GetMessage("String341")

            Case &H7A  ' z ;885
                Return g_ClsAppMessage.GetMessage("String342")

            Case &H7B   ' { ;885
                Return g_ClsAppMessage.GetMessage("String343")

            Case &H7C  ' | ;885
                Return g_ClsAppMessage.GetMessage("String344")

            Case &H7D  ' } ;885
                Return g_ClsAppMessage.GetMessage("String345")

            Case &H7E  ' ~ ;885
                Return g_ClsAppMessage.GetMessage("String346")

            Case &H80  ' €:Download calibration data
                Return g_ClsAppMessage.GetMessage("String347")

            Case &H90
                Return g_ClsAppMessage.GetMessage("String348")

            Case &H91
                Return g_ClsAppMessage.GetMessage("String349")

            Case &H92
                Return g_ClsAppMessage.GetMessage("String350")

            Case &H93
                Return g_ClsAppMessage.GetMessage("String351")

            Case &HA0
                Return g_ClsAppMessage.GetMessage("String352")

            Case &HA1
                Return g_ClsAppMessage.GetMessage("String353")

            Case &HB0
                Return g_ClsAppMessage.GetMessage("String354")

            Case &HC0
                Return g_ClsAppMessage.GetMessage("String355")

            Case &HD0
                Return g_ClsAppMessage.GetMessage("String356")

            ' For code &HFF the text depends on the control state of the docked device, so
            ' cradle.Device must be set here; a Nothing device throws, and the caller's Catch
            ' reports it.
            Case &HFF
                Select Case cradle.Device.Control
                    Case BaseDevice.EnumControl.POWER_ON
                        Return g_ClsAppMessage.GetMessage("String360")
                    Case BaseDevice.EnumControl.HORIZONTAL_IN
                        Return g_ClsAppMessage.GetMessage("String361")
                    Case BaseDevice.EnumControl.HORIZONTAL_OUT
                        Return g_ClsAppMessage.GetMessage("String362")
                    Case BaseDevice.EnumControl.EXHAUST_IN
                        Return g_ClsAppMessage.GetMessage("String363")
                    Case BaseDevice.EnumControl.EXHAUST_OUT
                        Return g_ClsAppMessage.GetMessage("String364")
                    Case BaseDevice.EnumControl.POWER_OFF
                        Return g_ClsAppMessage.GetMessage("String365")

                    ' These four control states reuse message keys in the String169 to String179
                    ' range rather than the 36x keys used above.
                    Case BaseDevice.EnumControl.SELF_ZERO_START
                        Return g_ClsAppMessage.GetMessage("String169")
                    Case BaseDevice.EnumControl.SELF_ZERO_END
                        Return g_ClsAppMessage.GetMessage("String178")
                    Case BaseDevice.EnumControl.SPAN_CHECK_START
                        Return g_ClsAppMessage.GetMessage("String170")
                    Case BaseDevice.EnumControl.SPAN_CHECK_END
                        Return g_ClsAppMessage.GetMessage("String179")

                    Case BaseDevice.EnumControl.CONNECTED
                        Return g_ClsAppMessage.GetMessage("String193")
                End Select

                ' A control state not listed above gives an empty status string.
                Return ""

            ' Any code not listed, e.g. &H50 or &H5D, falls here and shows as blank.
            Case Else
                Return ""

        End Select
    End Function

    ''' <summary>Get status string of cradle.</summary>
    Private Function GetCradleStr(ByVal stsCode As BaseCradle.EnumErrString) As String
        ' Only UP_DOWN has text; IDLE and any other value give an empty string.
        Select Case stsCode
            Case BaseCradle.EnumErrString.IDLE
                Return ""

            Case BaseCradle.EnumErrString.UP_DOWN
                Return g_ClsAppMessage.GetMessage("String167")

            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region " List view control's event handlers "

    ''' <summary>Show device form for viewing.</summary>
    Private Sub lvwDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDevice.DoubleClick, mniOpen.Click
        Try
            ' A "-" in the sample-interval column marks a row that has no detail view, so
            ' double-clicking it or choosing the Open menu item does nothing.
            Dim Message As String = lvwDevice.SelectedItems(0).SubItems(Me.chdSamInterval.Index).Text
            If Message = "-" Then
                Exit Sub
            End If
            ShowDeviceForm(True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Dim MessageStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MessageStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Show device form for viewing.</summary>
    Private Sub lvwDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwDevice.KeyDown
        Try
            ' Alt+Enter is excluded, so only a plain Enter opens the detail view; like the
            ' double-click, it always opens read-only.
            If (e.KeyCode = Keys.Enter) AndAlso (Not e.Alt) Then
                ShowDeviceForm(True)
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Dim MessageStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MessageStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Show device form by serial number selected.</summary>
    Private Sub ShowDeviceForm(ByVal IsReadOnly As Boolean)
        Try
            ' Every selected row is processed, so selecting several rows can open or bring forward
            ' several windows at once.
            If lvwDevice.SelectedItems.Count = 0 Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            For Each LVI As ListViewItem In lvwDevice.SelectedItems
                ' BRAVANIA-6000 and BRAVANIA-5 rows never open a detail form.
                If LVI.SubItems(Me.chdModel.Index).Text = "BRAVANIA-6000" OrElse LVI.SubItems(Me.chdModel.Index).Text = "BRAVANIA-5" _
                  OrElse CInt(LVI.SubItems(Me.lvwDevice.Columns.Count).Text) = -1 Then
                    ' The hidden sub-item just past the last visible column holds a number; -1
                    ' marks a row with no detail form, and text that is not a number makes CInt
                    ' throw, which ends the loop in the Catch.
                    Continue For
                End If

                Dim ModelCode As String
                Dim SerialNo As String = LVI.SubItems(Me.chdSerialNo.Index).Text
                ModelCode = LVI.SubItems(Me.chdModel.Index).Text
                Dim tmpDevice As BaseDevice = g_Cradles.DeviceBySerialNo(SerialNo)
                ' A device that g_Cradles reports as busy is skipped, while a serial with no
                ' connected device still opens from its stored data.
                If Not tmpDevice Is Nothing AndAlso BusyState(tmpDevice) Then Continue For
                ' The second hidden sub-item holds the row index passed to the form, which the
                ' form uses to load its data.
                Dim LviIndex As Integer = CInt(LVI.SubItems(Me.lvwDevice.Columns.Count + 1).Text)
                ' Only the two model codes tested here open a window; rows with any other model
                ' code are passed over silently.
                If ModelCode = "GX-6000" Then
                    Dim Frm As frmDevice6000 = GetDeviceFormBySerialNo6000(SerialNo)
                    ' No owned window exists for this serial, so a new one is created and owned by
                    ' this form, which lets the lookup function find it next time.
                    If Frm Is Nothing Then
                        ' Add to form owner collection.
                        Dim DV As New frmDevice6000(LviIndex)
                        Me.AddOwnedForm(DV)
                        DV.Show()

                        ' If editable then enter to updating mode.
                        If Not IsReadOnly Then
                            DV.ToEditMode()
                        End If
                    Else
                        ' Move form devie 6000 to active monitor.
                        Frm.Visible = True
                        ' Restoring a minimized window brings it back; otherwise Activate brings
                        ' it to the front.
                        If Frm.WindowState = FormWindowState.Minimized Then
                            Frm.WindowState = FormWindowState.Normal
                        Else
                            Frm.Activate()
                        End If
                        ' If editable then enter to updating mode.
                        If Not IsReadOnly Then
                            ' Switching an already open window to edit mode also reloads it from
                            ' the row index, so it shows the current row data.
                            Frm.ToEditMode()
                            Frm.ReloadDevice(LviIndex)
                        End If
                    End If
                Else
                    ' Same create-or-reuse flow as the branch above, using the form type for this
                    ' model and its own lookup.
                    If ModelCode = "CX-5" Then
                        Dim Frm As frmDeviceCX5 = GetDeviceFormBySerialNoCX5(SerialNo)
                        If Frm Is Nothing Then
                            ' Add to form owner collection.
                            Dim DV As New frmDeviceCX5(LviIndex)
                            Me.AddOwnedForm(DV)
                            DV.Show()

                            ' If editable then enter to updating mode.
                            If Not IsReadOnly Then
                                DV.ToEditMode()
                            End If
                        Else
                            ' Move form device CX-5 to active monitor.
                            Frm.Visible = True
                            If Frm.WindowState = FormWindowState.Minimized Then
                                Frm.WindowState = FormWindowState.Normal
                            Else
                                Frm.Activate()
                            End If
                            ' If editable then enter to updating mode.
                            If Not IsReadOnly Then
                                Frm.ToEditMode()
                                Frm.ReloadDevice(LviIndex)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Dim MessageStr As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(MessageStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Find data form device form with serial number.</summary>
    ''' <param name="serialNo">Serial number of device needed.</param>
    ''' <returns>The device form if found, else Nothing.</returns>
    Public Function GetDeviceFormBySerialNo6000(ByVal serialNo As String) As frmDevice6000
        ' Relies on detail forms being registered with AddOwnedForm; a window opened any other way
        ' is not found.
        Dim Frm As Form
        For Each Frm In Me.OwnedForms
            If TypeOf Frm Is frmDevice6000 Then
                ' The match is on the text of the form's serial header box, so the first owned
                ' form whose header equals the serial exactly is returned.
                If DirectCast(Frm, frmDevice6000).txtHeaderSerialNo.Text = serialNo Then
                    Return DirectCast(Frm, frmDevice6000)
                End If
            End If
        Next

        ' Nothing tells ShowDeviceForm to create a new window.
        Return Nothing
    End Function

    ''' <summary>Find data form device form with serial number.</summary>
    ''' <param name="serialNo">Serial number of device needed.</param>
    ''' <returns>The device form if found, else Nothing.</returns>
    Public Function GetDeviceFormBySerialNoCX5(ByVal serialNo As String) As frmDeviceCX5
        Dim Frm As Form
        For Each Frm In Me.OwnedForms
            If TypeOf Frm Is frmDeviceCX5 Then
                If DirectCast(Frm, frmDeviceCX5).txtHeaderSerialNo.Text = serialNo Then
                    Return DirectCast(Frm, frmDeviceCX5)
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>Delete device from database.</summary>
    Private Sub DeleteDevice()
        ' Check ok
        If Me.Status <> EnumStatus.STANDBY And Me.Status <> EnumStatus.POLLING_STOPPED Then Exit Sub
        ' Deletion is refused silently unless the form is in standby or polling has stopped, and
        ' also while checkStatus reports an upload in progress.
        If Me.checkStatus(BaseCradle.EnumStatus.UPLOAD_DATA_6000) = True Then Exit Sub

        Dim Conn As OleDbCon = Nothing

        Dim Message As String
        Dim ModelCode As String
        Dim VALUE As Boolean
        Dim FileNameArr() As String = Nothing

        ' The Finally below disconnects the database and resets the cursor on every exit path
        ' inside this Try, including the early Exit Subs.
        Try
            ' Column selected check
            If lvwDevice.SelectedItems.Count = 0 Then
                Message = g_ClsAppMessage.GetMessage("Message044")
                MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim SQL As String = ""

            ' Get password form
            Dim Frm As New frmPassword
            ' The password dialog runs before any database work; Cancel ends the delete with
            ' nothing changed.
            Dim DialogResult As DialogResult = Frm.ShowDialog()

            ' If dialog cancel or invalid password then exit..
            If DialogResult = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If DialogResult = DialogResult.Yes Then
                VALUE = True
            Else
                VALUE = False
            End If
            Frm.Dispose()

            Cursor.Current = Cursors.WaitCursor
            Const defaultWaitingTime As Long = 1000
            Const defaultReconnect As Integer = 10  ' times
            ' The connection takes a wait time of 1000 and up to 10 reconnect attempts, as the
            ' constants named above.
            Conn = New OleDbCon(g_Setting.DataLocation, _
              "<db-password>", defaultWaitingTime, defaultReconnect)

            Dim TempSerialNo As String = ""   ' string holding temp serial no
            ' Serial numbers are kept separately because the test history table is keyed by serial
            ' rather than by the IDs collected below.
            Dim TempSerials As New List(Of String)   ' every selected serial, for the test history
            Dim TempDelete As String = ""     ' string holding concatenate id for delete
            Dim TempSeperator As String = ""  ' comma seperator for query

            Dim LVI As ListViewItem
            ' All checks and ID lookups for every selected row finish before anything is deleted,
            ' so one connected device aborts the whole delete.
            For Each LVI In lvwDevice.SelectedItems

                ' Rows with the model code tested below add neither a serial nor IDs, so a
                ' selection made up only of such rows ends at the empty-ID check.
                ModelCode = LVI.SubItems(Me.chdModel.Index).Text

                ' BRAVANIA-6000 rows are skipped, so they contribute no IDs.
                If ModelCode <> "BRAVANIA-6000" Then ' For other model not 6000

                    ' Get serial no to delete from camplist
                    TempSerialNo = LVI.SubItems(Me.chdSerialNo.Index).Text
                    TempSerials.Add(TempSerialNo)

                    ' If the device is connected then don't let user delete.
                    If g_Cradles.DeviceBySerialNo(TempSerialNo) IsNot Nothing Then
                        ' A device still present in g_Cradles cannot be deleted; the message is
                        ' shown and no table is touched.
                        Message = g_ClsAppMessage.GetMessage("Message053")
                        MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    Dim RSC As System.Data.Common.DbDataReader
                    ' Single quotes in the serial are doubled so the value stays one SQL string
                    ' literal.
                    SQL = "SELECT DISTINCT ID FROM IDS WHERE SERIALNO = '" + TempSerialNo.Replace("'", "''") + "'"
                    RSC = Conn.SelectSql(SQL)

                    ' IDs are joined with commas into an IN list, e.g. IDs 4 and 9 give "4,9"; the
                    ' separator stays empty until the first ID has been added.
                    Do While RSC.Read()
                        TempDelete &= TempSeperator & RSC.GetValue(0)
                        TempSeperator = ","
                    Loop
                    ' The reader is closed before the next serial's query runs on the same
                    ' connection.
                    RSC.Close()
                End If
            Next

            '
            ' If there not a device id found thne exit.
            '
            If TempDelete = "" Then Exit Sub

            ' The confirmation only appears once at least one ID was found; when no ID is found
            ' the delete ends quietly, and history rows for the collected serials are not removed.
            Message = g_ClsAppMessage.GetMessage("Message014")
            If MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then Exit Sub

            ' All the deletes below run in one transaction, so the tables are committed together.
            Conn.BeginTrans()

            ' Delete from ids
            SQL = "DELETE"
            SQL += " FROM IDS"
            SQL += " WHERE ID IN (" + TempDelete + ")"
            ' Every table keyed by ID is cleared with the same comma-separated list built above.
            Conn.ExecuteSql(SQL)

            ' Delete from port
            SQL = "DELETE"
            SQL += " FROM PORT"
            SQL += " WHERE ID IN (" + TempDelete + ")"
            Conn.ExecuteSql(SQL)

            ' Delete from parameter
            SQL = "DELETE"
            SQL += " FROM PARAM"
            SQL += " WHERE ID IN (" + TempDelete + ")"
            Conn.ExecuteSql(SQL)

            ' Delete from parameter
            SQL = "DELETE"
            SQL += " FROM PARAM_CX5"
            SQL += " WHERE ID IN (" + TempDelete + ")"
            Conn.ExecuteSql(SQL)

            ' Delete from tabledata
            SQL = "DELETE"
            SQL += " FROM TABLE_DATA"
            SQL += " WHERE ID IN (" + TempDelete + ")"
            Conn.ExecuteSql(SQL)

            ' Delete from test history
            SQL = "DELETE"
            SQL += " FROM CLATESTHIST"
            SQL += " WHERE SERIALNO = ?"
            ' The history delete uses a "?" positional parameter and runs once for each collected
            ' serial.
            For Each TempSerialNo In TempSerials
                Conn.ExecuteSql(SQL, TempSerialNo)
            Next

            ' Commit happens only after every statement succeeded; an exception before it jumps to
            ' the Catch without reaching this line.
            Conn.CommitTrans()

            '
            ' Delete report files
            '
            If Not FileNameArr Is Nothing Then
                ' Report files are removed after the commit, and each empty or missing path is
                ' skipped, since Dir returns "" when no file matches.
                For I As Integer = 0 To FileNameArr.GetUpperBound(0)
                    If FileNameArr(I) = "" OrElse Dir(FileNameArr(I)) = "" Then Continue For
                    Kill(FileNameArr(I))
                Next I
            End If

            ' Refresh lvwDevice list.
            RefreshDeviceList()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + ControlChars.NewLine + ex.StackTrace)
            Message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Conn is still Nothing when the routine leaves before the connection is opened, such
            ' as on an empty selection, so the check avoids calling Disconnect on Nothing.
            If Conn IsNot Nothing Then
                Conn.Disconnect()
            End If
            ' The wait cursor set earlier is reset here whether the delete finished, was cancelled
            ' or failed.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region


End Class
