' Provides the shared serial-port base for the cradle and detector classes. It opens a clsSerial
' port with fixed framing settings, sends command strings and collects replies, and holds the
' control characters, error codes and response structures that derived classes use. The
' constructor configures and opens the port, retrying for about a second, and ReOpen repeats that
' retry when a send finds the port closed. Text replies are read until an ETB, EOT or CR ends
' them, while binary replies are read into a caller-supplied byte array until an expected length
' or a 24-byte short frame arrives. Text exchanges share the m_sendOK flag, so one waits while
' another has a reply outstanding, and in DEBUG log mode each exchange is appended to a per-port,
' per-day log file.
#Region "Option"
Option Strict On
#End Region

Imports DockingPC2.General

''' <summary>
''' MustInherit, so only derived classes are constructed. Each instance owns one port object in
''' m_Serial, which stays Nothing when built with the parameterless constructor or an empty port
''' name.
''' </summary>
Public MustInherit Class BaseCommunication

#Region "Argument Definition"
  ''' <summary>
  ''' The text reply loop ends on ETB, EOT or CR, and the binary loop checks STX, EOT, ACK, SUB and
  ''' NAK at fixed positions of a 24-byte frame.
  ''' </summary>
  Protected Const STX As Char = ChrW(&H2) ' 0x2 : Start Text
  Protected Const ETX As Char = ChrW(&H3) ' 0x3 : End Text
  Protected Const ETB As Char = ChrW(&H17) ' 0x17 : End Text Block
  Protected Const EOT As Char = ChrW(&H4) ' 0x4 : End of Transmission
  Protected Const ACK As Char = ChrW(&H6) ' 0x6 : Acknowledge
  Protected Const NAK As Char = ChrW(&H15) ' 0x15 : Negative Acknowledge
  Protected Const CR As Char = ChrW(&HD) ' 0xD : Menu Go to Top
  Protected Const SUBS As Char = ChrW(&H1A) ' 0x1A : Next Menu

  ' Other names the cradle and detector classes use for the same codes
  Protected Const vbStx As Char = STX
  Protected Const vbEtx As Char = ETX
  Protected Const vbEot As Char = EOT
  Protected Const vbAck As Char = ACK
  Protected Const vbNak As Char = NAK
  Protected Const vbSub As Char = SUBS
  Protected Const gEOT As Char = EOT
  Protected Const gACK As Char = ACK
  Protected Const chEOT As Char = EOT
  Protected Const chACK As Char = ACK
  Protected Const CHR_EOT As Char = EOT
  Protected Const CHR_ACK As Char = ACK
  Protected Const CHR_NAK As Char = NAK
  ''' <summary>
  ''' Same acknowledge code as an Integer, for comparing against numeric byte values rather than
  ''' characters.
  ''' </summary>
  Protected Const _ACK As Integer = &H6

  ' Receive errors, returned negated (-1 timeout, -2 checksum, -3 NAK, -4 header, -5 SUB)
  Protected Const rtnErrRcvTimeOut As Integer = 1
  Protected Const rtnErrRcvCheckSum As Integer = 2
  Protected Const rtnErrRcvResponseError As Integer = 3
  Protected Const rtnErrRcvHeader As Integer = 4
  Protected Const rtnErrCancelDownload As Integer = 5
#End Region

#Region "Const Definitions"
  Protected Const COMMA As Char = ","c
#End Region

#Region " Properties / Fields "
  ''' <summary>
  ''' Created and opened only by the port-name constructor. Sends, ReOpen, Dispose and SerialClose
  ''' all go through it.
  ''' </summary>
  Private m_Serial As DockingPC2.clsSerial

  Private m_PortName As String
  ''' <summary>
  ''' Default framing is 921600 baud, even parity, 8 data bits and one stop bit. These are copied
  ''' into m_Serial only in the constructor, so changing the properties later does not reconfigure a
  ''' port that has already been created.
  ''' </summary>
  Private m_BaudRate As Int32 = 921600
  Private m_Parity As String = "Even"
  Private m_DataBits As Int32 = 8
  Private m_StopBits As String = "One"

  '--- for internal use
  Private m_LastSendTime As Date = New Date(1900, 1, 1)
  ''' <summary>
  ''' Holds the last string written by either SendCommand overload, together with LastSendTime,
  ''' which is set at the same moment.
  ''' </summary>
  Private m_LastCommand As String = ""
  ''' <summary>
  ''' Gate for text exchanges. The text SendCommand waits in a loop while it is False, clears it
  ''' after writing, and sets it again when the reply loop or an exception ends. The binary overload
  ''' neither checks nor changes it.
  ''' </summary>
  Private m_sendOK As Boolean = True

  ''' <summary>
  ''' Reply wait in seconds. The text SendCommand uses it as the whole deadline, while the binary
  ''' overload uses it as the allowed gap after each received chunk. CommTimeOut exposes it as a
  ''' Short.
  ''' </summary>
  Protected m_CommTimeOut As Single = 3 '秒
  Protected m_CommMaxRetry As Short = 3
#End Region

#Region "Structures"

  ''' <summary>
  ''' These response holders carry fields only. Array members declared without bounds are Nothing
  ''' until a caller dimensions them, so code that fills them must ReDim first.
  ''' </summary>
  Structure StructureCommandResponse1
    Structure StructureRead
      Dim SensorValue() As Single '測定濃度
    End Structure
    Dim Read As StructureRead

    Structure StructureWrite
      Dim SensorIsOK() As Integer 'センサの有／無  0:無 / 1:有
    End Structure
    Dim Write As StructureWrite
  End Structure

  Structure StructureCommandResponse10
    Structure StructureRead
      Dim Ch() As Integer 'クレードルのセンサ有／無  0:無 / 1:有
    End Structure

    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse11
    Dim Read As Integer 'Notice point
    Dim Write As Boolean '設定 ON/OFF  0:クリア / 1:設定
    Dim Complete As Boolean
  End Structure

  Structure StructureCommandResponse12
    Dim Read As Integer 'パンチ状態 0:セットされてない / 1:パンチ中 / 2:パンチ未了
  End Structure

  Structure StructureCommandResponse13
    Dim Write As Integer
  End Structure

  Structure StructureCommandResponse14
    Structure StructureWrite
      Dim LED1 As Integer 'LED1点灯時間
      Dim LED2 As Integer  'LED2点滅時間
    End Structure
    Dim Write As StructureWrite

  End Structure

  Structure StructureCommandResponse15
    Structure StructureRead
      Dim GasName() As String 'センサの名称
      Dim Unit() As String  '単位
      Dim FullScale() As Single  'フルスケール
      Dim Digit() As Single  '小数点
      Dim GasName_l() As String 'センサの名称
      Dim Unit_l() As String  '単位
      Dim FullScale_l() As Single  'フルスケール
      Dim Digit_l() As Single  '小数点
    End Structure
    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse16
    Structure StructureRead
      Dim TimeOutA As Short 'タイムオーバーA
      Dim TimeOutB As Short 'タイムオーバーB
    End Structure
    Dim Read As StructureWrite

    Structure StructureWrite
      Dim TimeOutA As Short 'タイムオーバーA
      Dim TimeOutB As Short 'タイムオーバーB
    End Structure
    Dim Write As StructureWrite
  End Structure

  Structure StructureCommandResponse17
    Dim Read As Boolean 'DB共通設定の有／無  0:無 / 1:有
  End Structure

  Structure StructureCommandResponse18
    Dim Complete As Boolean 'First Cal 済み？  false:調整前 / true:調整済み
    Dim Ret As Integer '校正の状態 0:使用中 / 1:調整中 / 2:中断中
  End Structure

  Structure StructureCommandResponse19
    Structure StructureRead
      Dim Before() As Single 'センサの校正前データ
      Dim After() As Single 'センサの校正後データ
      Dim CalDate() As Date ''校正月日
      Dim BeforeIsLo() As Boolean '校正前を無視
      Dim AfterIsLo() As Boolean '調整失敗
    End Structure
    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse2
    Structure StructureRead
      Dim SensorValue() As Single 'センサの校正後データ
      Dim SensorIsLo() As Boolean '校正後無視
    End Structure
    Dim Read As StructureRead

  End Structure

  Structure StructureCommandResponse20
    Structure StructureData
      Dim Used As Integer 'ADJ番号の使用中か?  0:未使用 / 1:使用中
      Dim Passwd As String 'パスワード
    End Structure
    Dim Read As StructureData
    Dim Write As StructureData
  End Structure

  Structure StructureCommandResponse21
    Dim Read As Integer 'Double Pump
    Dim OptRead As Integer 'Double Pump
  End Structure

  Structure StructureCommandResponse22
    Structure StructureRead
      Dim Point() As Integer '校正完了後の点数 0:未調整 / 2:ゼロ調済／1:スパン調整済
      Dim Point_l() As Integer '校正完了後の点数 0:未調整 / 1:調整済
    End Structure
    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse23
    Structure StructureBuff
      Dim List() As String
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse24
    Structure StructureBuff
      Dim Station As Integer
      Dim User As Integer
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse25
    Structure StructureBuff
      Dim List() As String
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse26
    Structure StructureBuff
      Dim Type() As Integer
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse27
    Structure StructureBuff
      Dim Data() As Single
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse28
    Structure StructureBuff
      Dim Data() As String
    End Structure
    Dim Read As StructureBuff
  End Structure

  Structure StructureCommandResponse29
    Dim Data1 As Integer 'センサNo
    Dim Data2 As Integer 'センサPort
    Dim Data3 As Integer 'センサType
  End Structure

  Structure StructureCommandResponse3
    Dim Read As String
    Dim Write As String
  End Structure

  Structure StructureCommandResponse30
    Dim Data1 As Boolean 'センサ検出
    Dim Data2 As Boolean 'ポート検出
  End Structure

  Structure StructureCommandResponse31
    Dim Data() As Integer 'センサ有無
  End Structure

  Structure StructureCommandResponse32
    Dim Data1 As Integer
    Dim Data2 As Integer
    Dim Data3 As Integer
    Dim Data4 As Integer
  End Structure

  Structure StructureCommandResponse34
    Structure StructureRead
      Dim Sname As String 'センサ短縮名称
      Dim Lname As String 'センサ英語名称
      Dim factor As Single 'データ変換係数
    End Structure
    Dim Read() As StructureRead
  End Structure

  Structure StructureCommandResponse35
    Structure StructureRead
      Dim Warn As Single 'WARN
      Dim Alarm As Single 'ALARM
      Dim Ratio As Single 'TWA時間
      Dim type As Integer 'センサの校正種類
    End Structure
    Dim Read() As StructureRead
  End Structure

  Structure StructureCommandResponse36
    Structure StructureRead
      Dim LongName As String
      Dim Name As String
      Dim [Digit]() As Single
      Dim Point() As Integer
      Dim Unit() As String
      Dim FullScale() As Single
      Dim Warn() As Single 'WARN
      Dim Alarm() As Single 'ALARM
      Dim Stel() As Single 'STEL
      Dim Twa() As Single 'TWA時間
      Dim AutoCal() As Single '自動校正周期
      Dim Factor() As Single 'データ変換ファクタ
    End Structure
    Dim Read() As StructureRead
  End Structure

  Structure StructureCommandResponse37
    Dim State As Integer 'ブザー ／ ランプ点灯状態
    Dim Sec As Integer '時間
    Dim LastState As Integer
  End Structure

  Structure StructureCommandResponse38
    Dim externalAd As Single
    Dim data1 As Integer
    Dim data2 As Integer
  End Structure

  Structure StructureCommandResponse39
    Structure StructureRead
      Dim Name() As String '名称
      Dim FullScale() As Single 'フルスケール
      Dim Digit() As Single  '小数点
      Dim Unit() As String  '単位
      Dim Ratio() As Single  'TWA時間
    End Structure
    Dim Read() As StructureRead
  End Structure

  Structure StructureCommandResponse4
    Dim Read As Integer 'ADJ model名称
  End Structure

  Structure StructureCommandResponse40
    Dim BumpTime As Integer
    Dim threshold As Integer
    Dim BumpFailCalTime As Integer
    Dim BumpFailCal As Integer
  End Structure

  Structure StructureCommandResponse41
    Structure StructureRead
      Dim judge() As Integer 'ADJ-N0n scuess flag
      Dim result() As Single 'ADJ-No.n調整結果
      Dim test() As Single 'ADJ-No.n テストガス濃度
      Dim execDate() As Date  'ADJ-No.n テスト実施日
    End Structure
    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse42
    Structure StructureRead
      Dim LocalStatus() As String 'Local status
      Dim SubStatus() As String 'Sub status
      Dim SerialNo() As String '自己診断
    End Structure
    Dim Status As StructureRead
    Dim GlobalStatus As String 'Global status
  End Structure

  Structure StructureCommandResponse43
    Structure StructureRead
      Dim Name As String 'センサ名称
      Dim Unit As String '単位
      Dim Concentration As String 'Bump測定濃度
      Dim BumpResult As String 'Bump測定濃度(少数点2桁)
      Dim BumpJudge As String 'Bump判定結果
      Dim CalBefore As String '校正前データ
      Dim CalJudge As String '校正の判定結果
      Dim ZeroBefore As String 'レベル前データ
      Dim ZeroJudge As String 'ゼロの判定結果
      Dim LifeWarning As String
    End Structure
    Dim Gas() As StructureRead
  End Structure

  Structure StructureCommandResponse44
    Structure StructureRead
      Dim StartDate() As String
    End Structure
    Dim Read As StructureRead
  End Structure

  Structure StructureCommandResponse45
    Dim Mandown As Integer
    Dim Panic As Integer
    Dim Mandown1 As Integer
    Dim Mandown2 As Integer
    Dim Mandown3 As Integer
  End Structure

  Structure StructureCommandResponse46
    Dim No As Integer
    Dim Factor As Single
    Dim formura As String
    Dim ShortName As String
    Dim LongName As String
  End Structure

  Structure StructureCommandResponse47
    Dim Data1 As Single
    Dim Data2 As Single
  End Structure

  Structure StructureCommandResponse48
    Structure StructureRead
      Dim DBidx As Integer
      Dim Concentration As String
      Dim UnitStr As String
      Dim Name As String
      Dim LongName As String
    End Structure
    Dim GI() As StructureRead
  End Structure

  Structure StructureCommandResponse49
    Dim Name As String
    Dim LongName As String
    Dim CalValue As String
    Dim UnitStr As String
    Dim UseOrder As Integer
    Dim Base As Integer
  End Structure

  Structure StructureCommandResponse50
    Dim Remain As Integer
    Dim NextDate As Date
  End Structure

  Structure StructureCommandResponse51
    Dim SendMail As Boolean
    Dim SeverDomain As String
    Dim ServerIP As String
    Dim TimeZone As String
  End Structure

  Structure StructureCommandResponse52
    Dim SendFrom As String
    Dim SendTo As String
  End Structure

  Structure StructureCommandResponse6
    Dim Read As Date
    Dim Write As Date
  End Structure

  Structure StructureCommandResponse7
    Structure StructureRead
      Dim Sensor() As Integer
    End Structure
    Dim Read As StructureRead

    Structure StructureWrite
      Dim Sensor() As Integer
    End Structure
    Dim keep As StructureWrite
  End Structure

  Structure StructureCommandResponse8
    Structure StructureRead
      Dim SensorValue() As Single 'センサの値・濃度
      Dim SensorIsLo() As Boolean 'センサの状態  0:LO / 1:通常
    End Structure
    Dim Read As StructureRead

  End Structure

  Structure StructureCommandResponse9
    Dim Read As String
  End Structure
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Leaves m_Serial as Nothing and opens no port.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Configures and opens the named port. An empty name returns at once, leaving m_Serial Nothing
  ''' and PortName empty.
  ''' </summary>
  Public Sub New(ByVal pt As String)
    If pt = "" Then Exit Sub

    Try
      m_Serial = New clsSerial

      m_Serial.PortName = pt
      m_Serial.BaudRate = Me.BaudRate
      m_Serial.DataBits = Me.DataBits
      ' ParityN and StopBitsN turn the string settings into the numeric values of the
      ' System.IO.Ports Parity and StopBits enumerations, so each cast picks the matching member.
      m_Serial.Parity = CType(Me.ParityN, System.IO.Ports.Parity)
      m_Serial.StopBits = CType(Me.StopBitsN, System.IO.Ports.StopBits)

      Dim st As Date
      ' Open is retried every 10 ms for about one second, and DoEvents keeps the UI message loop
      ' running meanwhile. If the port is still not open, the loop just ends and construction
      ' continues with a closed port, which SendCommand later tries to reopen.
      st = Now.AddSeconds(1)
      Do
        m_Serial.SerialOpen()
        If m_Serial.IsOpen Then
          Exit Do
        End If
        System.Threading.Thread.Sleep(10)
        Application.DoEvents()
        If Now > st Then
          Exit Do
        End If
      Loop

      ' Stored even when opening failed, since ReOpen's error path looks up the cradle by this
      ' name.
      m_PortName = pt

    Catch ex As Exception
      ' Any failure in creating or configuring the port is logged and swallowed, and the object is
      ' still built.
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
    End Try
  End Sub

#End Region

#Region "Functions/Methods"
  Protected disposed As Boolean = False

  ''' <summary>
  ''' Closes the port only on the first call made with disposing True while the port is open.
  ''' disposed is set True on every call that does not throw, so later calls only log.
  ''' </summary>
  Friend Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    Try
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "In Dispose " & disposed & " - " & disposing & " - " & m_Serial.IsOpen)
      If Not Me.disposed Then
        If disposing Then
          If m_Serial.IsOpen Then
            m_Serial.Close()
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Serial Close")
          End If
        End If
      End If
      Me.disposed = True
    Catch ex As UnauthorizedAccessException
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
    End Try
  End Sub

  ''' <summary>
  ''' Repeats the constructor's one-second open retry on the existing port object, keeping its
  ''' settings, and logs whether the port ended up open. Callers check IsOpen afterwards, as both
  ''' SendCommand overloads do.
  ''' </summary>
  Public Sub ReOpen()
    Dim s As Date = Now.AddSeconds(1)
    Try
      Do
        m_Serial.SerialOpen()
        If m_Serial.IsOpen Then
          Exit Do
        End If
        System.Threading.Thread.Sleep(10)
        Application.DoEvents()
        If Now > s Then
          Exit Do
        End If
      Loop
      If Not m_Serial.IsOpen Then
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen failed." & m_Serial.PortName)
      Else
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen pass." & m_Serial.PortName)
      End If
    Catch ex As UnauthorizedAccessException
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen fail a " & m_Serial.PortName)
      ' When opening throws, the cradle registered under this port gets its CradleErrorCount set
      ' to one above g_Setting.TimeOutB.
      g_Cradles.DeviceByPort(Me.m_PortName).Cradle.CradleErrorCount = CShort(g_Setting.TimeOutB + 1)
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "ReOpen fail b " & m_Serial.PortName)
      g_Cradles.DeviceByPort(Me.m_PortName).Cradle.CradleErrorCount = CShort(g_Setting.TimeOutB + 1)
    End Try
  End Sub
#End Region

#Region "Interface Communication"
  Public Property PortName() As String
    Get
      Return m_PortName
    End Get
    Set(ByVal Value As String)
      m_PortName = Value
    End Set
  End Property

  Public Property DataBits() As Int32
    Get
      Return m_DataBits
    End Get
    Set(ByVal Value As Int32)
      m_DataBits = Value
    End Set
  End Property

  Public Property BaudRate() As Int32
    Get
      Return m_BaudRate
    End Get
    Set(ByVal Value As Int32)
      m_BaudRate = Value
    End Set
  End Property

  Public Property Parity() As String
    Get
      Return m_Parity
    End Get
    Set(ByVal Value As String)
      m_Parity = Value
    End Set
  End Property

  ''' <summary>
  ''' Matching ignores case, so "even" and "EVEN" both give 2. Unrecognized strings fall through the
  ''' Select with no Return, so the property yields 0, the None parity.
  ''' </summary>
  Private ReadOnly Property ParityN() As Integer
    Get
      Select Case m_Parity.ToUpper()
        Case "NONE" : Return 0
        Case "ODD" : Return 1
        Case "EVEN" : Return 2
        Case "MARK" : Return 3
        Case "SPACE" : Return 4
      End Select
    End Get
  End Property

  Public Property StopBits() As String
    Get
      Return m_StopBits
    End Get
    Set(ByVal Value As String)
      m_StopBits = Value
    End Set
  End Property

  ''' <summary>
  ''' Uses the same mapping scheme as ParityN: ONE gives 1, TWO gives 2, ONEPOINTFIVE gives 3, and
  ''' anything unrecognized gives 0, like NONE.
  ''' </summary>
  Public ReadOnly Property StopBitsN() As Integer
    Get
      Select Case m_StopBits.ToUpper()
        Case "NONE" : Return 0
        Case "ONE" : Return 1
        Case "TWO" : Return 2
        Case "ONEPOINTFIVE" : Return 3
      End Select
    End Get
  End Property

  Public Property LastSendTime() As Date
    Get
      Return m_LastSendTime
    End Get
    Set(ByVal Value As Date)
      m_LastSendTime = Value
    End Set
  End Property

  Public Property LastCommand() As String
    Get
      Return m_LastCommand
    End Get
    Set(ByVal Value As String)
      m_LastCommand = Value
    End Set
  End Property

  Public Property CommMaxRetry() As Short
    Get
      Return m_CommMaxRetry
    End Get
    Set(ByVal Value As Short)
      m_CommMaxRetry = Value
    End Set
  End Property

  ''' <summary>
  ''' The field is a Single, so the getter rounds with CShort, which uses banker's rounding: 2.5
  ''' reads back as 2 and 3.5 as 4.
  ''' </summary>
  Public Property CommTimeOut() As Short
    Get
      Return CShort(m_CommTimeOut)
    End Get
    Set(ByVal Value As Short)
      m_CommTimeOut = Value
    End Set
  End Property

  ''' <summary>
  ''' Builds a two-hex-digit checksum. It adds every character code, negates the total and keeps the
  ''' last two hex digits of the two's-complement result, so the sum plus the checksum is a multiple
  ''' of 256. Example: "AB" sums to 65+66=131 (0x83), Hex(-131) is FFFFFF7D, giving "7D", and
  ''' 0x83+0x7D=0x100. An empty string gives Hex(0)="0", which is padded to "00".
  ''' </summary>
  Public Function CalculateSum(ByVal calStr As String) As String
    Dim i As Int32
    Dim Sum As Int32 = 0
    Dim len As Int32 = calStr.Length
    For i = 1 To len
      Sum += Asc(calStr.Substring(i - 1, 1))
    Next

    Return Microsoft.VisualBasic.Right(Hex(-Sum), 2).PadLeft(2, "0"c)
  End Function

  ''' <summary>
  ''' Writes a text command and collects the reply as a string. Returns 0 when the reply ends in
  ''' ETB, EOT or CR, -1 when m_CommTimeOut seconds pass first, -9 when the port cannot be opened,
  ''' and Err.Number after a logged exception. retStr is cleared before reading, so on timeout it
  ''' holds whatever partial reply arrived.
  ''' </summary>
  Friend Function SendCommand(ByVal cmdStr As String, ByRef retStr As String) As Integer
    Try
      Dim detect As Boolean = True

      If Not m_Serial.IsOpen Then
        ReOpen()

        If Not m_Serial.IsOpen Then
          Return -9
        End If
      End If

      ' Waits until no other text exchange has a reply outstanding. m_sendOK is set back to True
      ' after a read loop ends, or when the exchange fails with an exception.
      Do
        If m_sendOK Then Exit Do
        System.Threading.Thread.Sleep(10)
        Application.DoEvents()
      Loop

      ' Both buffers are emptied so that leftovers from an earlier exchange are neither sent nor
      ' mistaken for this reply.
      m_Serial.DiscardOutBuffer()
      m_Serial.DiscardInBuffer()
      Dim detect2 As String = Microsoft.VisualBasic.Right(cmdStr, 1)

      m_Serial.Write(cmdStr)
      m_LastSendTime = Now
      m_LastCommand = cmdStr
      m_sendOK = False

      ' The deadline is fixed once, before reading, so even a reply that keeps arriving must
      ' finish within m_CommTimeOut seconds of the write.
      Dim st As Date = Now.AddSeconds(m_CommTimeOut)

      If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
        Try
          ' Uses one log file per port per day. Format "s" gives a sortable date-time whose first
          ' ten characters are the date with dashes, and removing the dashes leaves eight digits.
          Dim fn As String = StartupDirectory & "\log\BRAVANIA" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
          Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
          Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
          sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
          sw.Close()
          sw = Nothing
          fs = Nothing
        Catch ex As Exception

        End Try
      End If

      m_LastCommand = cmdStr
      retStr = ""

      ' Polls every 10 ms and appends whatever is buffered. The last character of the accumulated
      ' reply is checked at the top of each pass, and when ETB, EOT or CR ends it, detect is
      ' cleared and the loop stops.
      Do While Now < st
        If Microsoft.VisualBasic.Right(retStr, 1) = ETB Or Microsoft.VisualBasic.Right(retStr, 1) = EOT Or Microsoft.VisualBasic.Right(retStr, 1) = CR Then
          detect = False
          Exit Do
        Else

          System.Threading.Thread.Sleep(10)
          If m_Serial.BytesToRead > 0 Then
            retStr &= m_Serial.ReadExisting()
          End If
        End If

      Loop
      ' Set back before logging and evaluating the result, so the next text exchange may start
      ' even when this one timed out.
      m_sendOK = True
      If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
        Try
          Dim fn As String = StartupDirectory & "\log\BRAVANIA" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
          Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
          Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
          ' In the log, "<<" marks a reply cut off by the timeout and "<" marks a complete one.
          If detect Then
            sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " << " & ReplaceEscStr(retStr))
          Else
            sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " < " & ReplaceEscStr(retStr))
          End If
          sw.Close()
          sw = Nothing
          fs = Nothing
        Catch ex As Exception

        End Try
      End If

      If detect Then
        Return -1
      Else
        ' CR endings are rewritten to EOT so callers see one terminator form. Every CR inside the
        ' reply is rewritten as well.
        retStr = retStr.Replace(CR, EOT)

        Return 0
      End If

    Catch ex As Threading.ThreadAbortException
      ' A thread stopped while it waits for a reply frees the port for the next exchange.
      m_sendOK = True
      Return 0
    Catch ex As UnauthorizedAccessException
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      m_sendOK = True
      ' Returns the code from the VB Err object for the caught exception, which is distinct from
      ' the -1 and -9 results above.
      Return Err.Number
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      m_sendOK = True
      Return Err.Number
    Finally

    End Try
  End Function

  ''' <summary>
  ''' Binary exchange: writes a text command and reads raw bytes into retBin. The caller must size
  ''' retBin for the expected reply, since bytes are stored by index without resizing. bytelen comes
  ''' in as the expected reply length and is set to 24 when a short frame arrives. Returns 0 on a
  ''' complete reply, -1 on timeout, -2 when more bytes arrive than expected, and -9 when the port
  ''' cannot be opened.
  ''' </summary>
  Public Function SendCommand(ByVal cmdStr As String, ByRef retBin() As Byte, ByRef bytelen As Integer) As Integer
    Try
      Dim lang As String = ""
      Dim detect As Boolean = True
      Dim readEnd As Boolean
      Dim receivedBin() As Byte
      Dim nextIdx As Integer
      Dim readSize As Integer

      If Not m_Serial.IsOpen Then
        ReOpen()

        If Not m_Serial.IsOpen Then
          Return -9
        End If
      End If

      m_Serial.DiscardOutBuffer()
      m_Serial.DiscardInBuffer()
      Dim detect2 As String = Microsoft.VisualBasic.Right(cmdStr, 1)

      m_Serial.Write(cmdStr)
      m_LastSendTime = Now
      m_LastCommand = cmdStr

      ' The wait for the first byte grows with the expected size: one second per 20480 bytes plus
      ' one, rounded by CInt. For 40960 bytes that is 3 s, and for 10240 bytes 1.5 rounds to 2 s.
      Dim et As Integer = CInt(bytelen / 20480 + 1)
      Dim st As Date = Now.AddSeconds(et)

      If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
        Try
          Dim fn As String = StartupDirectory & "\log\BRAVANIA" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
          Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
          Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
          Dim log As String = Format(Now, "HH:mm:ss.ff") & " > "

          ' In DEBUG mode, commands with "Y1,W" at characters 6 to 9 are logged as bracketed hex
          ' codes, one per character, instead of with control names.
          If Mid(cmdStr, 6, 4) = "Y1,W" Then
            lang = ""
            For i As Integer = 0 To cmdStr.Length - 1
              lang &= "[" & Hex(Asc(Mid(cmdStr, i + 1, 1))).PadLeft(2, "0"c) & "]"
            Next
            log &= lang
            bytelen = 30
          Else
            log &= ReplaceEscStr(cmdStr)
          End If
          sw.WriteLine(log)
          sw.Close()
          sw = Nothing
          fs = Nothing
        Catch ex As Exception

        End Try
      End If

      readSize = 0
      readEnd = False
      lang = ""

      Do While Now < st
        System.Threading.Thread.Sleep(10)
        nextIdx = m_Serial.BytesToRead
        If nextIdx > 0 Then
          ' Each chunk is read in full into a temporary array. It is then copied into retBin at
          ' the current offset and also added to lang as bracketed hex for the log.
          ReDim receivedBin(nextIdx - 1)
          m_Serial.Read(receivedBin, 0, nextIdx)

          For j As Integer = 0 To receivedBin.GetUpperBound(0)
            retBin(readSize + j) = receivedBin(j)
            lang &= "[" & Hex(receivedBin(j)).PadLeft(2, "0"c) & "]"
          Next

          readSize += receivedBin.GetLength(0)

          ' A reply of exactly 24 bytes with STX first, EOT last and ACK, SUB or NAK at index 19
          ' counts as a complete short frame, whatever bytelen was expected. bytelen is set to 24
          ' so the caller knows only that much is valid.
          If readSize = 24 Then
            If Chr(retBin(0)) = STX AndAlso Chr(retBin(23)) = EOT AndAlso (Chr(retBin(19)) = ACK OrElse Chr(retBin(19)) = SUBS OrElse Chr(retBin(19)) = NAK) Then
              bytelen = 24
              detect = False
              Exit Do
            End If
          End If

          If readSize = bytelen Then
            'データ受信完了
            detect = False
            Exit Do
          End If
          ' Over-length replies return -2 at once, before the received-data log line is written.
          If readSize > bytelen Then
            'データ数不一致
            Return -2
          End If

          ' Every received chunk pushes the deadline to m_CommTimeOut seconds from now. After the
          ' first bytes arrive, the timeout therefore measures silence between chunks rather than
          ' total time.
          st = Now.AddSeconds(m_CommTimeOut)
        End If
      Loop


      If g_AppLog.Mode = General.AppLog.EnumLogMode.DEBUG Then
        Try
          Dim fn As String = StartupDirectory & "\log\BRAVANIA" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
          Dim fs As System.IO.FileStream = New System.IO.FileStream(fn, IO.FileMode.Append)
          Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
          Dim log As String
          If detect Then
            log = Format(Now, "HH:mm:ss.ff") & " << "
          Else
            log = Format(Now, "HH:mm:ss.ff") & " < "
            ' The 24-byte frame and replies to Y1 commands are logged as hex, and other binary
            ' payloads only as a marker.
            If bytelen = 24 Then
              log &= ReplaceEscStr(lang)
            Else
              If Mid(cmdStr, 6, 2) = "Y1" Then
                log &= lang
              Else
                log &= " (binary) "
              End If
            End If
          End If
          sw.WriteLine(log)
          sw.Close()
          sw = Nothing
          fs = Nothing
        Catch ex As Exception

        End Try
      End If

      If detect Then
        Return -1
      Else
        Return 0
      End If

    Catch ex As Threading.ThreadAbortException
      ' A thread abort returns 0, the same as success.
      Return 0
    Catch ex As UnauthorizedAccessException
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      Return Err.Number
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
      Return Err.Number
    Finally

    End Try
  End Function

  ''' <summary>
  ''' Closes the port without changing disposed. A later Dispose then finds the port closed and does
  ''' not close it again.
  ''' </summary>
  Public Sub SerialClose()
    Try
      m_Serial.Close()
    Catch ex As UnauthorizedAccessException
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
    Catch ex As Exception
      g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
    End Try
  End Sub

  ''' <summary>
  ''' Makes commands and replies readable in the log by spelling control characters as bracketed
  ''' names. CR is left unchanged.
  ''' </summary>
  Public Function ReplaceEscStr(ByVal buf As String) As String
    buf = buf.Replace(STX, "[STX]")
    buf = buf.Replace(ETX, "[ETX]")
    buf = buf.Replace(ETB, "[ETB]")
    buf = buf.Replace(EOT, "[EOT]")
    buf = buf.Replace(ACK, "[ACK]")
    buf = buf.Replace(NAK, "[NAK]")
    buf = buf.Replace(SUBS, "[SUB]")

    Return buf
  End Function


#End Region

End Class
