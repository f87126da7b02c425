' Implements the command handlers of the GX6000 cradle and the collection that holds all connected
' cradles. Each handler sets the comm timeout from g_Setting.TimeOutA, builds a two-letter command
' with an "R" or "W" argument, and sends it through MakeCmdStrAndSendCmdStr, which waits for a
' reply ending in EOT (Chr(4)). A nonzero code from the send is returned as is; otherwise fixed
' character offsets in the reply are parsed into the m_ fields, and any exception during send or
' parse becomes -9. The Cradles collection finds cradles and their attached devices by slave
' number, port, serial number or ID, and detaches and disposes them by port.
Option Strict On
Partial Public Class CradleGX6000
    Inherits BaseCradle

#Region "AutoBump"
    ''' <summary>
    ''' Reads the EB setting into m_EB and returns 0, the send code, or -9.
    ''' </summary>
    Friend Overrides Function AutoBumpPastDueRead() As Integer
        Try
            ' m_EB is reset first, so an early return or a parse failure leaves -1 rather than a
            ' stale value from an earlier read.
            m_EB = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "EB"
            Dim arg As String = "R"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            ' On success the reply must hold at least 11 characters, because the value is the
            ' single character at zero-based offset 10; a shorter reply or a non-digit there
            ' throws, and the method returns -9.
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_EB = CInt(RetStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' Writes data as the EB value and then stores the value the device echoes back at offset 10,
    ''' not the value that was sent.
    ''' </summary>
    Friend Overrides Function AutoBumpPastDueWrite(ByVal data As Integer) As Integer
        Try
            m_EB = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "EB"
            Dim arg As String = "W"
            ' CStr gives the plain decimal text, so 1 is sent as "1" and a value of 10 or more is
            ' sent as two characters.
            Dim Cmd As String = CStr(data)
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_EB = CInt(RetStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the EB read, but uses the AB command and stores the result in m_AutoBump.
    ''' </summary>
    Friend Overrides Function AutoBumpRead() As Integer
        Try
            ' Reset to -1 so callers can tell a failed read from a real 0 or 1.
            m_AutoBump = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "AB"
            Dim arg As String = "R"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_AutoBump = CInt(RetStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' Sends data as the AB value; m_AutoBump then holds the echoed character from offset 10.
    ''' </summary>
    Friend Overrides Function AutoBumpWrite(ByVal data As Integer) As Integer
        Try
            m_AutoBump = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "AB"
            Dim arg As String = "W"
            Dim Cmd As String = CStr(data)
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_AutoBump = CInt(RetStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

#Region "MP Password"
    ''' <summary>
    ''' Reads the password flag and the password text. Unlike the other handlers, the stored fields
    ''' are not reset first, so on failure they keep their earlier values.
    ''' </summary>
    Friend Overrides Function PasswordSetRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "MP"
            Dim arg As String = "R"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_PasswordOnOff = CInt(RetStr.Substring(10, 1))
            ' The password is taken as four characters starting at offset 12, so a reply needs at
            ' least 16 characters; with a shorter reply this throws and -9 is returned, even
            ' though m_PasswordOnOff was already updated.
            m_Password = RetStr.Substring(12, 4) 'Max 4bytes

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' isOn and dat are sent together as one comma-joined argument, and both fields are then
    ''' refreshed from the echoed reply.
    ''' </summary>
    Friend Overrides Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "MP"
            Dim arg As String = "W"
            ' For example, isOn 1 and dat "1234" give "1,1234"; dat is not padded or cut here, so
            ' its length is left to the caller and the device.
            Dim Cmd As String = CStr(isOn) & "," & dat
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_PasswordOnOff = CInt(RetStr.Substring(10, 1))
            m_Password = RetStr.Substring(12, 4) 'Max 4bytes

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

#Region "SDcard Status"
    ''' <summary>
    ''' Reads the SQ status as a single digit at offset 10 into m_SDcardSts.
    ''' </summary>
    Friend Overrides Function SDcardStsRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "SQ"
            Dim arg As String = "R"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            m_SDcardSts = CInt(RetStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Sends L0 with an empty argument. Only the send code matters, because the reply is not
    ''' parsed.
    ''' </summary>
    Friend Overrides Function CradlePowerOff() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "L0"
            Dim arg As String = "W"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

#Region "Adosorbed Gas"
    ''' <summary>
    ''' Default indexer over m_AdsorbedGas; the index is passed straight to the array, so an
    ''' out-of-range value throws in the caller.
    ''' </summary>
    Default Friend Property AdsorbedGas(ByVal Index As Integer) As CorrectType
        Get
            Return m_AdsorbedGas(Index)
        End Get
        Set(ByVal Value As CorrectType)
            m_AdsorbedGas(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads 30 adsorbed-gas entries, one command per index from "00" to "29". Each reply is parsed
    ''' into the entry whose number the reply carries.
    ''' </summary>
    Friend Function AdsorbedGasRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "GL"
            Dim arg As String = "R"
            Dim index As Integer
            ' The loop stops at the first failing entry; entries already read stay updated, and
            ' the rest keep their old contents.
            For index = 0 To 30 - 1
                ' PadLeft gives two-digit indices, so 5 becomes "05" and 29 stays "29".
                Dim Cmd As String = CStr(index).PadLeft(2, "0"c)
                Dim RetStr As String = ""
                Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
                If rtn <> 0 Then
                    Return rtn
                End If

                'GX6000
                '1.Format
                'Pos    Len    Name
                '1      2      Cmd Header : QB
                '3      1      Each                     ('/' etc)
                '4      6      LT-485 address
                '10     2      Each                     ('R ', 'W ', 'E ')
                '12     1      Each                     ('1' etc)
                '13     8      Data                     ('CalDate', 'CalDueDate' etc)
                '21     1      Terminator : EOT(&H04)

                Cmd = RetStr.Substring(10, 35)

                ' The 35 characters from offset 10 are expected to hold six comma-separated
                ' fields: id, name, unit, low value, boundary and high value; fewer fields make
                ' the indexing below throw, and -9 is returned.
                Dim data() As String = Split(Cmd, ",")

                ' The entry slot comes from the id in the reply, not from the loop index, so a
                ' reply carrying a different id overwrites that other slot.
                Dim id As Integer = CInt(data(0))
                m_AdsorbedGas(id).GasName = data(1)
                m_AdsorbedGas(id).GasUnit = data(2)
                m_AdsorbedGas(id).LowFc = data(3)
                m_AdsorbedGas(id).Boundary = data(4)
                m_AdsorbedGas(id).HighFc = data(5)
            Next
            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' Sends all 30 entries of sendData. The array needs at least 30 elements and non-Nothing
    ''' string fields; otherwise an exception stops the loop and -9 is returned.
    ''' </summary>
    Friend Function AdsorbedGasWrite(ByVal sendData() As CorrectType) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "GL"
            Dim arg As String = "W"
            Dim index As Integer
            For index = 0 To 30 - 1
                ' Each field is padded and then cut to a fixed width (text to the right, numbers
                ' to the left), giving 2+1+10+1+4+1+3+1+8+1+3 = 35 characters, the same width the
                ' reply parser reads back. For example, GasName "CH4" becomes "CH4" followed by
                ' seven spaces, and a 12-character name is cut to its first 10.
                Dim Cmd As String _
                = CStr(index).PadLeft(2, "0"c) _
                & "," & Mid(sendData(index).GasName.PadRight(10), 1, 10) _
                & "," & Mid(sendData(index).GasUnit.PadRight(4), 1, 4) _
                & "," & Mid(sendData(index).LowFc.PadLeft(3), 1, 3) _
                & "," & Mid(sendData(index).Boundary.PadLeft(8), 1, 8) _
                & "," & Mid(sendData(index).HighFc.PadLeft(3), 1, 3)
                Dim RetStr As String = ""
                ' Entries are sent one at a time, so a failure partway leaves the device with
                ' earlier entries already written.
                Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
                If rtn <> 0 Then
                    Return rtn
                End If

                'GX6000
                '1.Format
                'Pos    Len    Name
                '1      2      Cmd Header : QB
                '3      1      Each                     ('/' etc)
                '4      6      LT-485 address
                '10     2      Each                     ('R ', 'W ', 'E ')
                '12     1      Each                     ('1' etc)
                '13     8      Data                     ('CalDate', 'CalDueDate' etc)
                '21     1      Terminator : EOT(&H04)

                Cmd = RetStr.Substring(10, 35)

                ' The echoed record is parsed the same way as in AdsorbedGasRead, so m_AdsorbedGas
                ' reflects what the device returned, padding included.
                Dim data() As String = Split(Cmd, ",")

                Dim id As Integer = CInt(data(0))
                m_AdsorbedGas(id).GasName = data(1)
                m_AdsorbedGas(id).GasUnit = data(2)
                m_AdsorbedGas(id).LowFc = data(3)
                m_AdsorbedGas(id).Boundary = data(4)
                m_AdsorbedGas(id).HighFc = data(5)
            Next
            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

#Region "Actual Gas"
    ''' <summary>
    ''' Returns one element of the array from the last ActualGasRead; before a successful read, or
    ''' with idx out of range, the array access fails in the caller.
    ''' </summary>
    Friend ReadOnly Property ActualGas(ByVal idx As Integer) As String
        Get
            Return m_ActualGas(idx)
        End Get
    End Property

    ''' <summary>
    ''' Reads the LA list once, with argument "00", and replaces m_ActualGas with the
    ''' comma-separated fields of the reply.
    ''' </summary>
    Friend Function ActualGasRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "LA"
            Dim arg As String = "R"
            Dim index As Integer
            ' index is never assigned, so it holds the default 0 and the argument is "00".
            Dim Cmd As String = CStr(index).PadLeft(2, "0"c)
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            Cmd = RetStr.Substring(10, 29)

            ' Split returns a new array, so the number of fields the device returns sets the valid
            ' idx range of ActualGas; for example, "A,B,C" gives indices 0 to 2.
            m_ActualGas = Split(Cmd, ",")

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

#Region "Manual Cal"
    ''' <summary>
    ''' Reads the CX flag and stores it inverted as m_ManualCal; for example, a reply character "0"
    ''' stores 1, and any other character stores 0.
    ''' </summary>
    Friend Overrides Function ManualCalRead() As Integer
        Try
            ' Reset to -1 so that a failure is visible to the caller.
            m_ManualCal = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "CX"
            Dim arg As String = "R"
            Dim Cmd As String = ""
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            'AutoBump chagned to 0,1 from 1,2
            'on=0, off=1
            '   -> defined PrMCal
            'GX6000
            'on=1, off=0
            m_ManualCal = CInt(IIf(RetStr.Substring(10, 1) = "0", 1, 0))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function

    ''' <summary>
    ''' Writes the CX flag with the same inversion as the read, so reading back after a successful
    ''' write gives data again when data is 0 or 1.
    ''' </summary>
    Friend Overrides Function ManualCalWrite(ByVal data As Integer) As Integer
        Try
            m_ManualCal = -1

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdSet As String = "CX"
            Dim arg As String = "W"
            ' Only data = 1 sends "0"; every other value, including 0 and -1, sends "1".
            Dim Cmd As String = CStr(IIf(data = 1, "0", "1"))
            Dim RetStr As String = ""
            Dim rtn As Integer = MakeCmdStrAndSendCmdStr(CmdSet, arg, Cmd, Chr(4), RetStr)
            If rtn <> 0 Then
                Return rtn
            End If

            'GX6000
            '1.Format
            'Pos    Len    Name
            '1      2      Cmd Header : QB
            '3      1      Each                     ('/' etc)
            '4      6      LT-485 address
            '10     2      Each                     ('R ', 'W ', 'E ')
            '12     1      Each                     ('1' etc)
            '13     8      Data                     ('CalDate', 'CalDueDate' etc)
            '21     1      Terminator : EOT(&H04)

            'AutoBump chagned to 0,1 from 1,2
            'on=0, off=1 -> defined PrMCal
            'GX6000
            'on=1, off=0
            m_ManualCal = CInt(IIf(RetStr.Substring(10, 1) = "0", 1, 0))

            Return 0
        Catch ex As Exception
            Return -9 'Return E.
        End Try
    End Function
#End Region

#Region "H2Disp"
    Friend Overrides Function H2DispRead() As Integer
    End Function

    Friend Overrides Function H2DispWrite(ByVal data As Integer) As Integer
    End Function
#End Region

End Class

#Region "Cradles"
''' <summary>
''' A CollectionBase list of BaseCradle objects. Every lookup scans in insertion order, returns the
''' first match, and swallows exceptions by returning Nothing.
''' </summary>
Public Class Cradles
    Inherits CollectionBase

    ''' <summary>
    ''' Adding a cradle also sets its Confirm flag to True; the same cradle can be added more than
    ''' once.
    ''' </summary>
    Public Sub Add(ByVal Cradle As BaseCradle)
        List.Add(Cradle)
        Cradle.Confirm = True
    End Sub

    ''' <summary>
    ''' An out-of-range index is ignored without error, unlike Item, which throws.
    ''' </summary>
    Public Sub Remove(ByVal idx As Integer)
        If idx > Count - 1 Or idx < 0 Then
            Return
        End If
        List.RemoveAt(idx)
    End Sub

    ''' <summary>
    ''' Casts the stored object back to BaseCradle; the list only receives cradles through Add, so
    ''' the cast holds for items added there.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal idx As Integer) As BaseCradle
        Get
            Return CType(List.Item(idx), BaseCradle)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first cradle whose SlaveNo equals the argument, or Nothing when there is no
    ''' match.
    ''' </summary>
    Public ReadOnly Property CradleBySlaveNo(ByVal SlaveNo As Short) As BaseCradle
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If cradle.SlaveNo = SlaveNo Then
                        Return cradle
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Port matching uses ordinary string equality, so a different case or spelling of the port
    ''' name does not match.
    ''' </summary>
    Public ReadOnly Property CradleByPort(ByVal port As String) As BaseCradle
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If cradle.CommPort = port Then
                        Return cradle
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads each cradle's SerialNumber structure and compares its Read value with serialNo; an
    ''' exception in one cradle ends the search with Nothing.
    ''' </summary>
    Public ReadOnly Property CradleBySerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                Dim cradle As BaseCradle
                Dim sn As BaseCommunication.StructureCommandResponse9
                For Each cradle In List
                    sn = cradle.SerialNumber
                    If sn.Read = serialNo Then
                        Return cradle
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Cradles without an attached device are skipped; the first device whose SerialNo matches is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property DeviceBySerialNo(ByVal serialNo As String) As BaseDevice
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.SerialNo = serialNo Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same search as DeviceBySerialNo, but returns the owning cradle instead of the device.
    ''' </summary>
    Public ReadOnly Property cradleByDeviceSerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.SerialNo = serialNo Then
                            Return cradle
                        End If
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Matches on the device's own PortName, which can differ from the cradle's CommPort used by
    ''' CradleByPort.
    ''' </summary>
    Public ReadOnly Property DeviceByPort(ByVal port As String) As BaseDevice
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.PortName = port Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The slave number compared is the cradle's, yet a matching cradle with no device is passed
    ''' over, and the search continues to later cradles.
    ''' </summary>
    Public ReadOnly Property DeviceBySlaveNo(ByVal SlaveNo As Short) As BaseDevice
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.SlaveNo = SlaveNo Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' id is converted with CDbl before comparing; non-numeric text throws, the exception is
    ''' swallowed, and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property DeviceByID(ByVal id As String) As BaseDevice
        Get
            Try
                Dim cradle As BaseCradle
                For Each cradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.ID = CDbl(id) Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch e As Exception
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Detaches the device from every cradle whose device ID matches. The cradles stay in the list,
    ''' and the device's back-reference to its cradle is left as it is.
    ''' </summary>
    Public Sub RemoveDeviceByID(ByVal id As Integer)
        Try
            Dim cradle As BaseCradle
            For Each cradle In List
                If Not cradle.Device Is Nothing Then
                    If cradle.Device.ID = id Then
                        cradle.Device = Nothing
                    End If
                End If
            Next
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes every cradle on the given port. A cradle with a device gets its serial link closed
    ''' and the device unlinked in both directions before it is disposed.
    ''' </summary>
    Public Sub RemoveByPort(ByVal port As String)
        Try
            Dim cradle As BaseCradle
            Dim i As Integer
            ' The loop runs backward so that RemoveAt does not shift the items still to be
            ' visited; a forward loop would skip the item after each removal.
            For i = List.Count - 1 To 0 Step -1
                cradle = CType(List.Item(i), BaseCradle)
                If cradle.CommPort = port Then
                    ' SerialClose is called only when a device is attached; a cradle without a
                    ' device goes straight to Dispose.
                    If Not cradle.Device Is Nothing Then
                        cradle.SerialClose()
                        cradle.Device.Cradle = Nothing
                        cradle.Device = Nothing
                    End If
                    ' Dispose comes before RemoveAt; if either throws, the loop stops silently and
                    ' cradles at lower indices on the same port stay in the list.
                    cradle.Dispose(True)
                    List.RemoveAt(i)
                End If
            Next
        Catch e As Exception
        End Try
    End Sub
End Class
#End Region
