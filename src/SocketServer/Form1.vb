Imports System
Imports System.IO
Imports System.Threading
Imports System.Timers
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Drawing

Namespace SocketServer
''' <summary>
''' Summary description for Form1.
''' </summary>
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
#Region " Data Members "

	' Code that are platform independend
	Private myMBus As New MBusProtocol()

	Private myMsg As New UserMessages()

	' Timer for new readings
	Private myReadingTimer As System.Timers.Timer

	' Flag marking that search is in progress
	Private bInSearchThread As Boolean

#Region " Grouped Code Panel "
	'Config Panel State Flags
	Private nCPanelState As Integer
	''' <summary>
	''' nCPanelState is a plain Integer, so the compiler accepts any value. Only assign one of these
	''' three constants so that checks against them stay exhaustive.
	''' </summary>
	Private Const CPANEL_NEW As Integer = 0
	Private Const CPANEL_ADD As Integer = 1
	Private Const CPANEL_CHANGE As Integer = 2

	'Reading Panel State Flags
	Private nRPanelState As Integer
	''' <summary>
	''' nRPanelState follows the same rule: it should only hold RPANEL_READY or RPANEL_RUNNING.
	''' </summary>
	Private Const RPANEL_READY As Integer = 0
	Private Const RPANEL_RUNNING As Integer = 1

	'XML actions
	Private Const XML_REMOVE As Integer = 0
	''' <summary>
	''' These action codes must stay distinct from each other. They are compared only by value, not
	''' by type.
	''' </summary>
	Private Const XML_ADD As Integer = 1
	Private Const XML_CHANGE As Integer = 2

	'Reset Energy Types
	Private Const RST_ACTIVE As Integer = 0
	''' <summary>
	''' RST_ACTIVE and RST_REACTIVE select the energy type to reset, and their values must stay
	''' distinct.
	''' </summary>
	Private Const RST_REACTIVE As Integer = 1
	''' <summary>
	''' MAX_PROFILES is declared in this group but is not an energy reset type.
	''' </summary>
	Private Const MAX_PROFILES As Integer = 8
#End Region

#Region " Storage to DataBase "
	'Storage flag
	Private bStorageActive As Boolean = False	' start/stop
	Private bStorageWithTimer As Boolean = False	' with/without timer

	'Storage time variable
	Private myStorageTimer As System.Timers.Timer
	Private myLastStorage As DateTime

	'DataBase column names, reference to hash table
	Private sStorageHeaders(MAX_PROFILES) As String
	''' <summary>
	''' Hashtable stores keys and values as Object, so nothing is type-checked when entries are
	''' added. Casts on read fail at run time if a wrong type was stored. A missing key returns
	''' Nothing instead of throwing.
	''' </summary>
	Private myHashStorage As New Hashtable()
#End Region

	' Current manufacturer chosen from the combo box
	Private sManufacturer As String

	' Current culture that we use for decimal sign
	Private sCurrentCulture As System.String

#Region " Automatic Search "
	' Thread for automatic search of connected countewr
	Private tSearch As System.Threading.Thread

	' Current address for search
	Private nSearchAdr As Integer

	' Testing data
	Private nTestPolls As Integer
	''' <summary>
	''' The test counters are plain Integer fields with no overflow check. They throw
	''' OverflowException only after Integer.MaxValue increments under the default checked
	''' arithmetic.
	''' </summary>
	Private nTestNoAnswer As Integer
	Private nTestDataLink As Integer
	Private nTestOthers As Integer
#End Region

	' Property that sets and gets the full path to xml file
	Private _PathXml As String
	' Property that sets and gets the path to the counters file
	Private _CountersXml As String
	' Property that sets and gets the value of secondary address
	Private _SecondaryAdr As String
#End Region

	''' <summary>
	''' The main entry point for the application.
	''' </summary>
	<STAThread()> _
	Shared Sub Main()
		' STAThread is required here: Windows Forms dialogs such as FolderBrowserDialog, plus the
		' clipboard and drag-and-drop, need a single-threaded apartment and can fail without it.
		' Application.Run blocks until the form closes.
		Application.Run(New Form1())
	End Sub

	Public Sub New()
		' In Visual Basic the base constructor call must be the first statement.
		' InitializeComponent follows it, so no control exists before that call, and the
		' WithEvents handlers are hooked only as it assigns each field.
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' disposing is False when this runs from the finalizer. Managed members such as components
	''' must then be left alone, which is why they are only disposed inside the If.
	''' </summary>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		' The base class is called last so the form's own container is released before the base
		' disposes the form's handle and controls.
		MyBase.Dispose(disposing)
	End Sub

#Region " Form Layout and Methods "

	Friend WithEvents lstStatus As System.Windows.Forms.ListBox

	''' <summary>
	''' This Windows Forms timer ticks on the UI thread, so its handler may touch controls directly.
	''' The System.Timers.Timer fields (reading and storage timers) raise Elapsed on a thread-pool
	''' thread unless SynchronizingObject is set, so their handlers must marshal to the UI thread
	''' with Invoke before touching any control.
	''' </summary>
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
	Friend WithEvents tabMonitor As System.Windows.Forms.TabPage
	Friend WithEvents btnExport As System.Windows.Forms.Button
	Friend WithEvents btnImport As System.Windows.Forms.Button

	Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents tabStorage As System.Windows.Forms.TabPage
	Friend WithEvents pickerStartTime As System.Windows.Forms.DateTimePicker
	Friend WithEvents pickerStopTime As System.Windows.Forms.DateTimePicker
	Friend WithEvents btnStart As System.Windows.Forms.Button
	Friend WithEvents btnStop As System.Windows.Forms.Button
	Friend WithEvents lblStartStorage As System.Windows.Forms.Label
	Friend WithEvents lblStopStorage As System.Windows.Forms.Label
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents lblStorageState As System.Windows.Forms.Label
	Friend WithEvents boxAdvancedSettings As System.Windows.Forms.GroupBox
	Friend WithEvents lblCounterList As System.Windows.Forms.Label

	' Visual Studion Designer objects
	Private components As System.ComponentModel.IContainer
#End Region
End Class
End Namespace
