' Declares the fields, constructors and disposal for a Windows Forms window that shows history
' records in a tree view and list views, with check boxes, radio buttons, menus and buttons around
' them. Each constructor first builds the controls through InitializeComponent and only then
' stores its arguments, so the stored values can be read once the controls exist. Print state, the
' last selected or clicked tree node and list item, and the column index constants live at form
' level. Their values therefore persist between calls for as long as the form instance lives.
Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime
Imports System.Collections
Imports System.Data.SqlClient
Imports DockingPC2.General
Imports DockingPC2.Parameter
Imports DockingPC2.RS232C
Imports DockingPC2.Data
Imports DockingPC2.Network


Partial Public Class frmLog
	Inherits System.Windows.Forms.Form

#Region " Declare member variables "

    Private m_LogType As String ' Print mode

#End Region

#Region " define component "

	''' <summary>
	''' Holds components owned by the form. It can remain Nothing, which is why Dispose checks it
	''' before disposing.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' WithEvents lets methods attach to these controls with Handles clauses. Friend makes the
	''' controls reachable from other code in the same assembly.
	''' </summary>
	Friend WithEvents chkSerialNo As System.Windows.Forms.CheckBox
	Friend WithEvents chkStationID As System.Windows.Forms.CheckBox
	Friend WithEvents chkUserID As System.Windows.Forms.CheckBox
	Friend WithEvents tvwHistory As System.Windows.Forms.TreeView
	Friend WithEvents ilsHistory As System.Windows.Forms.ImageList
	Friend WithEvents lvwHistory As System.Windows.Forms.ListView

	Friend WithEvents pnlCondition As System.Windows.Forms.Panel
	Friend WithEvents pnlLeft As System.Windows.Forms.Panel
	Friend WithEvents pnlRight As System.Windows.Forms.Panel
	Friend WithEvents pnlBase As System.Windows.Forms.Panel
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents pnlDetail As System.Windows.Forms.Panel
	Friend WithEvents lhdHeader As DockingPC2.LogHeader
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnPrint As System.Windows.Forms.Button
	Friend WithEvents btnClipBoard As System.Windows.Forms.Button
	Friend WithEvents pnlButton As System.Windows.Forms.Panel
	Friend WithEvents splListDetail As System.Windows.Forms.Splitter
	Friend WithEvents splLeftRight As System.Windows.Forms.Splitter

	Friend WithEvents lvwPrint As System.Windows.Forms.ListView
	Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdStationID As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdUserID As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdDate As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdJudge As System.Windows.Forms.ColumnHeader

	Friend WithEvents rdbDate As System.Windows.Forms.RadioButton
	Friend WithEvents grpBase As System.Windows.Forms.GroupBox
	Friend WithEvents rdbType As System.Windows.Forms.RadioButton
	Friend WithEvents btnReport As System.Windows.Forms.Button
	Friend WithEvents lvwPrintTest As System.Windows.Forms.ListView
	Friend WithEvents chdSno As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdStn As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdUser As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdMdl As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdDt As System.Windows.Forms.ColumnHeader
	Friend WithEvents chdJdg As System.Windows.Forms.ColumnHeader
	Friend WithEvents mnuTree As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mniDeleteList As System.Windows.Forms.MenuItem
    Friend WithEvents chdBumpItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdBumpCh6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCh6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuHeader As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents btnNetwork As System.Windows.Forms.Button
    Friend WithEvents btnImport2 As System.Windows.Forms.Button
    Friend WithEvents grpBRAVANIA6000 As System.Windows.Forms.GroupBox
    Friend WithEvents btnReportCSV As System.Windows.Forms.Button
    Friend WithEvents mniDeleteTree As MenuItem

#End Region

#Region " declare local variables "

    ' enum variables 
    Private m_whereFrom As enumWhereFrom = enumWhereFrom.MAIN
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so a form built with the parameterless
    ''' constructor still holds a usable string.
    ''' </summary>
    Private m_SerialNo As String = ""
    Private m_DefaultID As Integer
    Private m_DefaultSendNo As Integer

    ''' <summary>
    ''' These fields hold printing state at form level rather than in local variables. A reader,
    ''' page counters or header text set in one call are still present on the next call.
    ''' </summary>
    Private m_SRforPrint As StreamReader
    Private m_CountPage As Integer
    Private m_TotalPage As Integer
    Private m_HeaderTitle As String = ""
    Private m_HeaderDateTime As String = ""
    Private m_LogColName As String = ""
    Private m_LogColNameTest As String = ""
    Private m_PrintAttr() As PrintAttr
    ''' <summary>
    ''' The initializer runs each time an instance is created, before the constructor body. It
    ''' builds a 7-point regular font once per form.
    ''' </summary>
    Private m_fntCalTest As Font = New Font("MS UI Gothic", 7, FontStyle.Regular)
    Private m_fntNormalSize As Single = 9
    ' Countermeasure for page rewrite irregularities ( X Series only )
    Private m_DoNotExec As Boolean = True

    ' Global Variables (Last Selected Item Index and ListItem)
    Private m_lastSelectedIndex As Short

    ''' <summary>
    ''' The list item and the tree node are each tracked twice, once for the last selection and once
    ''' for the last click. Selection and click can therefore refer to different entries.
    ''' </summary>
    Private m_lastSelectedListItem As ListViewItem
    Private m_lastClickListItem As ListViewItem

    Private m_lastSelectedTree As TreeNode
    Private m_lastClickTreeNode As TreeNode


    ' column index
    Private Const LVM_HISTORY_NO_COL As Integer = 0            ' No.
    Private Const LVM_HISTORY_SERIAL_NO_COL As Integer = 1     ' Serial No.
    Private Const LVM_HISTORY_STATION_COL As Integer = 2       ' Station ID
    Private Const LVM_HISTORY_USER_COL As Integer = 3          ' User ID
    Private Const LVM_HISTORY_MODEL_COL As Integer = 4         ' Model
    Private Const LVM_HISTORY_LOGDATE_COL As Integer = 5       ' Date
    ''' <summary>
    ''' The indexes are not contiguous: 6, 7, 9 and 10 have no constant here. Reordering the list
    ''' view's columns means updating these values, and any code that uses the unnamed positions
    ''' directly.
    ''' </summary>
    Private Const LVM_HISTORY_EVENT_COL As Integer = 8        ' Result Event
    Private Const LVM_HISTORY_ID_COL As Integer = 11        ' ID
    Private Const LVM_HISTORY_LOGNO_COL As Integer = 12     ' Log No



    ''' <summary>
    ''' Each form instance gets its own General.Comparer, so its state is never shared with another
    ''' open form.
    ''' </summary>
    Dim m_Comp As New General.Comparer


#End Region

#Region " declare constructor "

    ''' <summary>
    ''' With the optional serialNo omitted, the argument is an empty string, the same as
    ''' m_SerialNo's initializer. A call with only whereFrom therefore leaves the serial number in
    ''' its default state.
    ''' </summary>
    Public Sub New(ByVal whereFrom As enumWhereFrom, Optional ByVal serialNo As String = "")

        '  Invoke the initial process
        InitializeComponent()

        m_whereFrom = whereFrom
        m_SerialNo = serialNo

    End Sub

    ''' <summary>
    ''' Leaves m_whereFrom at MAIN and m_SerialNo empty. A parameterless constructor is also what
    ''' the Windows Forms designer needs to open the form.
    ''' </summary>
    Public Sub New()

        '  Invoke the initial process
        InitializeComponent()

    End Sub


#End Region

#Region " define component "

    ''' <summary>
    ''' The disposing flag is True when called through Dispose and False when called from
    ''' finalization. Owned components are released only in the first case, because other managed
    ''' objects may already be finalized in the second. The base call runs in both cases so the
    ''' form's own resources are always released.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
