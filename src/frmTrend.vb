' Declares the native GDI line and rectangle calls with their raster-operation, stock-object and
' pen-style constants, the state for the log being shown, page counters for printing and the
' selected graph units, plus the controls of the trend window. The constructor has to run
' InitializeComponent before any control field is touched, because WithEvents fields stay Nothing
' until something assigns them. Dispose releases the components container only on the disposing
' path and then always calls the base Form.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DockingPC2.General.Graph
Imports System.Drawing.Printing
Imports DockingPC2.General

Partial Public Class frmTrend
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' GDI draws the outline with the DC's current pen and fills the inside with its current brush,
	''' so selecting the NULL_BRUSH stock object first gives an outline only.
	''' </summary>
	Private Declare Function Rectangle Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal ulCornerX As Integer, ByVal ulCornerY As Integer, ByVal lrCornerX As Integer, ByVal lrCornerY As Integer) As Boolean
	Private Declare Function SetROP2 Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal fnDrawMode As Integer) As Boolean
	Private Declare Function GetStockObject Lib "gdi32.dll" (ByVal fnObject As Integer) As Integer
	''' <summary>
	''' SelectObject returns the object that was selected before; that object has to be put back
	''' before a pen from CreatePen is handed to DeleteObject, because GDI will not delete an object
	''' that is still selected into a DC.
	''' </summary>
	Private Declare Function SelectObject Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal hgdiObject As Integer) As Integer
	''' <summary>
	''' MoveToEx sets the current position that the next LineTo starts from, and LineTo leaves the
	''' position at its end point, so a run of LineTo calls draws one connected polyline.
	''' </summary>
	Private Declare Function MoveToEx Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal lpPoint As POINTAPI) As Integer
	Private Declare Function LineTo Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Integer
	Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As Integer) As Integer
	''' <summary>
	''' crColor is a Win32 COLORREF laid out as 0x00BBGGRR, so a .NET Color has to go through
	''' ColorTranslator.ToWin32 first, not Color.ToArgb.
	''' </summary>
	Private Declare Function CreatePen Lib "gdi32.dll" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer

	''' <summary>
	''' Raster-operation codes for SetROP2. The trailing notes are reverse Polish: D is the
	''' destination pixel, P is the pen, and x, n, a and o stand for XOR, NOT, AND and OR. For
	''' example, R2_NOTXORPEN (DPxn) sets each pixel to NOT(D XOR P), so drawing the same line twice
	''' puts the original pixels back.
	''' </summary>
	Private Const R2_BLACK As Integer = &H1
	Private Const R2_NOTMERGEPEN As Integer = &H2 'DPon
	Private Const R2_MASKNOTPEN As Integer = &H3 'DPna
	Private Const R2_NOTCOPYPEN As Integer = &H4 'PN
	Private Const R2_MASKPENNOT As Integer = &H5 'PDna
	Private Const R2_NOT As Integer = &H6 'Dn
	Private Const R2_XORPEN As Integer = &H7 'DPx
	Private Const R2_NOTMASKPEN As Integer = &H8 'DPan
	Private Const R2_MASKPEN As Integer = &H9 'DPa
	Private Const R2_NOTXORPEN As Integer = 10 'DPxn
	Private Const R2_NOP As Integer = 11 'D
	Private Const R2_MERGENOTPEN As Integer = 12 'DPno
	Private Const R2_COPYPEN As Integer = 13 'P
	Private Const R2_MERGEPENNOT As Integer = 14 'PDno
	Private Const R2_MERGEPEN As Integer = 15 'DPo
	Private Const R2_WHITE As Integer = 16
	''' <summary>
	''' Index values for GetStockObject. HOLLOW_BRUSH is an alias of NULL_BRUSH, so both return the
	''' same object, and STOCK_LAST equals the highest index listed here. Stock objects never need
	''' DeleteObject.
	''' </summary>
	Private Const WHITE_BRUSH As Integer = 0
	Private Const LTGRAY_BRUSH As Integer = 1
	Private Const GRAY_BRUSH As Integer = 2
	Private Const DKGRAY_BRUSH As Integer = 3
	Private Const BLACK_BRUSH As Integer = 4
	Private Const NULL_BRUSH As Integer = 5
	Private Const HOLLOW_BRUSH As Integer = NULL_BRUSH
	Private Const WHITE_PEN As Integer = 6
	Private Const BLACK_PEN As Integer = 7
	Private Const NULL_PEN As Integer = 8
	Private Const OEM_FIXED_FONT As Integer = 10
	Private Const ANSI_FIXED_FONT As Integer = 11
	Private Const ANSI_VAR_FONT As Integer = 12
	Private Const SYSTEM_FONT As Integer = 13
	Private Const DEVICE_DEFAULT_FONT As Integer = 14
	Private Const DEFAULT_PALETTE As Integer = 15
	Private Const SYSTEM_FIXED_FONT As Integer = 16
	Private Const STOCK_LAST As Integer = 16
	''' <summary>
	''' Pen styles for CreatePen. GDI honours the dash and dot styles only when the pen width is 1;
	''' wider pens with these styles draw solid.
	''' </summary>
	Private Const PS_SOLID As Integer = 0
	Private Const PS_DASH As Integer = 1       ' -------
	Private Const PS_DOT As Integer = 2        ' .......
	Private Const PS_DASHDOT As Integer = 3    ' _._._._
	Private Const PS_DASHDOTDOT As Integer = 4 ' _.._.._
	Private Const PS_NULL As Integer = 5
	Private Const PS_INSIDEFRAME As Integer = 6
	Private Const PS_USERSTYLE As Integer = 7
	Private Const PS_ALTERNATE As Integer = 8

	Private Const TYPE_EVENT As Integer = -1

	Private m_P1 As Point
	Private m_P2 As Point

	Private m_IsPaint As Boolean = False

	Private m_Graph As New DockingPC2.General.Graph
	Private m_LogID As Integer
	Private m_LogSerialNo As String
	Private m_LogSamID As String
	Private m_LogModel As String
	Private m_LogType As Integer
	Private m_LogSamDate As Date

	Private m_folder As String

	''' <summary>
	''' Column indexes into the items of lvwLogList. Index 0 is the item's own text, which is
	''' SubItems(0), and the later columns are the subitems after it.
	''' </summary>
	Private Const LVW_LOG_NO_COL As Integer = 0
	Private Const LVW_LOG_DATE_COL As Integer = 1
	Private Const LVW_LOG_GAS_COL As Integer = 2

	''' <summary>
	''' PrintDocument raises PrintPage once for each page, so the open reader and the page counters
	''' must live in fields to keep the read position and page number from one call to the next.
	''' </summary>
	Private m_SRforPrint As StreamReader
	Private m_CountPage As Integer
	Private m_TotalPage As Integer
	Private m_HeaderTitle As String = ""
	Private m_HeaderDateTime As String = ""
	Private m_LogColName As String = ""

	Private m_first As Boolean = True
	Private m_DoNotExec As Boolean = True

	Private m_CurrentGraphUnit As Integer
	Private m_CurrentGraphUnit1st As Integer
	Private m_CurrentGraphUnitIR As Integer

	Private Const DATABUFF As Integer = 100

	''' <summary>
	''' Container for the designer-created components. It can be Nothing, which is why Dispose
	''' checks it first.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' When disposing is False the call comes from the finalizer, and there other managed objects
	''' must not be used, so components is released only when disposing is True.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Declaring the controls WithEvents lets Handles clauses wire up their events, and assigning a
	''' new instance to one of these fields moves those handlers over to the new object.
	''' </summary>
	Friend WithEvents pnlListAndGraph As System.Windows.Forms.Panel
	Friend WithEvents pnlGraph As System.Windows.Forms.Panel
	Friend WithEvents chkData1 As System.Windows.Forms.CheckBox
	Friend WithEvents btnRestore As System.Windows.Forms.Button
	Friend WithEvents chkData2 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData3 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData0 As System.Windows.Forms.CheckBox
	Friend WithEvents btnPrint As System.Windows.Forms.Button
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents btnDownUp As System.Windows.Forms.Button
	Friend WithEvents btnRightLeft As System.Windows.Forms.Button
	Friend WithEvents btnUpDown As System.Windows.Forms.Button
	Friend WithEvents btnLeftRight As System.Windows.Forms.Button
	Friend WithEvents chkOnlyEvent As System.Windows.Forms.CheckBox
	Friend WithEvents rdoList As System.Windows.Forms.RadioButton
	Friend WithEvents rdoGraph As System.Windows.Forms.RadioButton
	Friend WithEvents chkEvent As System.Windows.Forms.CheckBox
	Friend WithEvents picLogGraph As System.Windows.Forms.PictureBox
	Friend WithEvents lvwLogList As System.Windows.Forms.ListView
	Friend WithEvents pnlList As System.Windows.Forms.Panel
	Friend WithEvents btnClipBoard As System.Windows.Forms.Button
	Friend WithEvents ttpLog As System.Windows.Forms.ToolTip
	Friend WithEvents hsbLogGraph As System.Windows.Forms.HScrollBar
	Friend WithEvents vsbLogGraph As System.Windows.Forms.VScrollBar
	Friend WithEvents btnPrevious As System.Windows.Forms.Button
	Friend WithEvents pnlBase As System.Windows.Forms.Panel
	Friend WithEvents pnlHeader As System.Windows.Forms.Panel
	Friend WithEvents splGraph As System.Windows.Forms.Splitter
	Friend WithEvents splHeader As System.Windows.Forms.Splitter
	Friend WithEvents btnHeader As System.Windows.Forms.Button
	Friend WithEvents pnlOutput As System.Windows.Forms.Panel
	Friend WithEvents chkData4 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData5 As System.Windows.Forms.CheckBox
	Friend WithEvents grpCAT As System.Windows.Forms.GroupBox
	Friend WithEvents rdoCATGraph2 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoCATGraph1 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoCATGraph0 As System.Windows.Forms.RadioButton
	Friend WithEvents grpIR As System.Windows.Forms.GroupBox
	Friend WithEvents rdoIRGraph0 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoIRGraph1 As System.Windows.Forms.RadioButton
	Friend WithEvents mnuHeader As System.Windows.Forms.ContextMenu
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
	Friend WithEvents lhdHeader As DockingPC2.LogHeader
End Class
