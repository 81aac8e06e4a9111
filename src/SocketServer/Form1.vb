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
	Private Const CPANEL_NEW As Integer = 0
	Private Const CPANEL_ADD As Integer = 1
	Private Const CPANEL_CHANGE As Integer = 2

	'Reading Panel State Flags
	Private nRPanelState As Integer
	Private Const RPANEL_READY As Integer = 0
	Private Const RPANEL_RUNNING As Integer = 1

	'XML actions
	Private Const XML_REMOVE As Integer = 0
	Private Const XML_ADD As Integer = 1
	Private Const XML_CHANGE As Integer = 2

	'Reset Energy Types
	Private Const RST_ACTIVE As Integer = 0
	Private Const RST_REACTIVE As Integer = 1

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
		Application.Run(New Form1())
	End Sub

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region " Form Layout and Methods "

	Friend WithEvents lstStatus As System.Windows.Forms.ListBox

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
