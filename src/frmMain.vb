' Declares the controls of a main window (device list view with column headers and image lists,
' log list box, command buttons, port and solenoid signal indicators with labels, context menus, a
' timer) together with the form's shared state fields. The constructor builds the form through
' InitializeComponent, and Dispose releases the component container before handing off to the base
' form. Every control is declared WithEvents, so its events can be bound to handlers with Handles
' clauses.
Option Explicit On 

Imports System.IO
Imports System.Threading
Imports DockingPC2.DevInfo
Imports DockingPC2.General
Imports DockingPC2.DatabaseUtility
Imports System.Management
Imports System.Drawing.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Component Designer"

    ''' <summary>
    ''' Container that owns non-control components; Dispose releases it only when it has been
    ''' created.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lvwDevice As ListView
    Friend WithEvents ilsDeviceLarge As ImageList
    Friend WithEvents ilsDeviceSmall As ImageList
    Friend WithEvents chdSerialNo As ColumnHeader
    Friend WithEvents chdDateTime As ColumnHeader
    Friend WithEvents tmrStatusTime As System.Windows.Forms.Timer
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents btnCalibration As System.Windows.Forms.Button
    Friend WithEvents btnBump As System.Windows.Forms.Button
    Friend WithEvents chdCalInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdSamInterval As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdIDDisp As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalLimitDisp As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCalLimitType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLunchBreak As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAlarmSilence As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLogOverwrite As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBackLightTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdLoadDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents chdStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid1 As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid2 As System.Windows.Forms.Label
    Friend WithEvents lblSolenoid3 As System.Windows.Forms.Label
    Friend WithEvents btnViewLogs As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents rdoLargeIcon As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDetails As System.Windows.Forms.RadioButton
    Friend WithEvents chdNextCalDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents pnlComSignal As System.Windows.Forms.Panel
    Friend WithEvents pnlSolenoidSignal As System.Windows.Forms.Panel
    Friend WithEvents pnlCommand As System.Windows.Forms.Panel
    Friend WithEvents pnlListType As System.Windows.Forms.Panel
    Friend WithEvents chkConnectedDevice As System.Windows.Forms.CheckBox
    Friend WithEvents mniOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.ContextMenu
    Friend WithEvents chdCOMM As System.Windows.Forms.ColumnHeader
    Friend WithEvents ttpMain As System.Windows.Forms.ToolTip
    Friend WithEvents mniEdit As System.Windows.Forms.MenuItem
    Friend WithEvents chdNextTestDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents mnuLogList As System.Windows.Forms.ContextMenu
    Friend WithEvents mniAutoScroll As System.Windows.Forms.MenuItem
    Friend WithEvents chdContrast As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlCancel As System.Windows.Forms.Panel
    Friend WithEvents chdAlarmLatching As System.Windows.Forms.ColumnHeader
    Friend WithEvents mniDownload As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mniPowerOff As System.Windows.Forms.MenuItem
    Friend WithEvents mniClearLogs As System.Windows.Forms.MenuItem
    Friend WithEvents chdOxyAlarm As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Signal is a custom type. WithEvents on it and on the other Signal fields lets their events
    ''' be handled with Handles clauses.
    ''' </summary>
    Friend WithEvents sigSolenoid1 As Signal
    Friend WithEvents sigPort As Signal
    Friend WithEvents sigSolenoid2 As Signal
    Friend WithEvents sigSolenoid3 As Signal
    Friend WithEvents chdDestination As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdAutoZero As ColumnHeader
    Friend WithEvents chdLBMode As ColumnHeader
    Friend WithEvents chdBhTime As ColumnHeader
    Friend WithEvents chdBeep As ColumnHeader
    Friend WithEvents chdLoggerClear As ColumnHeader
    Friend WithEvents chdDateFormat As ColumnHeader
    Friend WithEvents chdCradleSno As ColumnHeader
    Friend WithEvents btnCylinders As Button
    Friend WithEvents sigSolenoid7 As Signal
    Friend WithEvents sigSolenoid6 As Signal
    Friend WithEvents sigSolenoid5 As Signal
    Friend WithEvents sigSolenoid4 As Signal
    Friend WithEvents lblSolenoid7 As Label
    Friend WithEvents lblSolenoid6 As Label
    Friend WithEvents lblSolenoid5 As Label
    Friend WithEvents lblSolenoid4 As Label
    Friend WithEvents btnBRAVANIA As Button
    Friend WithEvents mniParameter As System.Windows.Forms.MenuItem
    Friend WithEvents btnAlarmCheck As Button
    Friend WithEvents lblSD As Label
    Friend WithEvents chdModel As ColumnHeader
#End Region

#Region "Member Declaration"
    ''' <summary>
    ''' Integer constant fixed at compile time. Its unit is not stated here.
    ''' </summary>
    Const CHECK_TIMEOUT As Integer = 1

    ''' <summary>
    ''' The Long argument is read by the Date(Long) constructor as a tick count, in 100-nanosecond
    ''' units from the start of year 1. It must lie within the range Date supports, or construction
    ''' throws.
    ''' </summary>
    Private m_AutoProcessTime As Date = New Date(3155378112000000000L)
    ''' <summary>
    ''' Separate fixed string values. Because string literals are interned, every reference to the
    ''' same literal is the same object.
    ''' </summary>
    Private m_LockBGProcess As String = "LockBGProcess"
    Private m_LockRefresh As String = "LockRefresh"
    ''' <summary>
    ''' Stays Nothing until a thread is assigned. Both Boolean flags start as False.
    ''' </summary>
    Private m_COMCheckThread As Thread
    Private m_COMCheckStatus As Boolean
    Private m_COMCheckControl As Boolean
    ''' <summary>
    ''' Stays Nothing until a reader is assigned. The two page counters start at 0.
    ''' </summary>
    Private m_SRforPrint As StreamReader
    Private m_CountPage As Integer
    Private m_TotalPage As Integer
    ''' <summary>
    ''' These start as empty strings rather than Nothing, so members such as Length work on them
    ''' without a null check.
    ''' </summary>
    Private m_HeaderTitle As String = ""
    Private m_HeaderDateTime As String = ""
    Private m_LogColName As String = ""
    ''' <summary>
    ''' The array is Nothing until it is sized or assigned, so check it before indexing.
    ''' </summary>
    Private m_PrintAttr() As PrintAttr
    ''' <summary>
    ''' Qualified with General to select that namespace's Comparer type.
    ''' </summary>
    Private m_Comp As General.Comparer
    'Define event status
    Private m_Status As EnumStatus
    ''' <summary>
    ''' Like m_Status, it starts at EnumStatus's zero-valued member until it is set.
    ''' </summary>
    Private m_NeedResult As EnumStatus
    ''' <summary>
    ''' Created up front so the list is never Nothing. ArrayList stores Object, so items must be
    ''' cast when read.
    ''' </summary>
    Private m_selectedDeviceIDAry As New ArrayList
#End Region

#Region "Form declaration"
    ''' <summary>
    ''' MyBase.New must run first so the base Form exists before InitializeComponent creates and
    ''' attaches the controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call. Managed components are released only
        ' in that case, not during finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Called unconditionally so the base form releases its own resources on both paths.
        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region "class declaration"
    ''' <summary>
    ''' Starts as Nothing. m_ProcStartTime starts at Date.MinValue until it is assigned.
    ''' </summary>
    Private m_LastLogMessage As String
    Private m_ProcStartTime As DateTime
#End Region

#Region "variable declaration"
    ''' <summary>
    ''' Starts as an empty string, unlike m_LastLogMessage, which starts as Nothing.
    ''' </summary>
    Private m_lastlogText As String = ""
#End Region

End Class
