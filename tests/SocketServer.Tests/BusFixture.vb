Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' The bus of the tests: in a new working directory, COM1 leads through socat to the meter
' stand-in with stubs/meters.txt, and COM2 to test-port, where a test answers by itself. Form1
' finds its data folder through the registry key, and every message box is answered.
Public Class BusFixture
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "mbus-test-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DataFolder As String = Path.Combine(Folder, "data")
    ' What the stand-in printed: the frames it got and its answers
    Public ReadOnly StandInLog As New List(Of String)
    Private ReadOnly myProcesses As New List(Of Process)
    Private ReadOnly myAnswers As New Queue(Of DialogResult)
    Private ReadOnly myShown As New List(Of String)
    Private ReadOnly myWatcher As New Thread(AddressOf WatchMessageBoxes) With {.IsBackground = True}

    Public Sub New()
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(DataFolder)
        Environment.CurrentDirectory = Folder
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Folder, "registry"))
        Using myKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Dordanor\M-Bus Master")
            myKey.SetValue("Path", DataFolder)
        End Using
        myWatcher.Start()

        Start("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=meter-port")
        Start("socat", "pty,raw,echo=0,link=COM2 pty,raw,echo=0,link=test-port")
        While Not (File.Exists("meter-port") And File.Exists("test-port"))
            Thread.Sleep(50)
        End While
        Dim myStandIn As Process = Start("mono", """" & Path.Combine(sBin, "MeterStandIn.exe") & """ meter-port """ & Path.Combine(sBin, "meters.txt") & """")
        Dim myReader As New Thread(Sub()
                                       Dim sLine As String = myStandIn.StandardOutput.ReadLine()
                                       While Not sLine Is Nothing
                                           SyncLock StandInLog
                                               StandInLog.Add(sLine)
                                           End SyncLock
                                           sLine = myStandIn.StandardOutput.ReadLine()
                                       End While
                                   End Sub) With {.IsBackground = True}
        myReader.Start()
        While StandInLog.Count = 0          ' "2 meters on meter-port": it listens
            Thread.Sleep(50)
        End While
    End Sub

    Private Function Start(ByVal sProgram As String, ByVal sArgs As String) As Process
        Dim myProcess As Process = Process.Start(New ProcessStartInfo(sProgram, sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        myProcesses.Add(myProcess)
        Return myProcess
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stand-in first: it ends by itself once socat is gone
        For Each myProcess As Process In Enumerable.Reverse(myProcesses)
            myProcess.Kill()
            myProcess.WaitForExit()
        Next
        Directory.Delete(Folder, True)
    End Sub

    ' A new Form1, shown and loaded
    Public Function ShowForm() As SocketServer.Form1
        Dim myForm As New SocketServer.Form1()
        myForm.Show()
        Return myForm
    End Function

    ' Writes the counters given, else Kitchen (meter 1) and Garage (meter 2), and the settings COM1,
    ' 9600 baud, manufacturer DEF, then shows a new Form1
    Public Function LoadForm(ByVal ParamArray sCounters() As String) As SocketServer.Form1
        If sCounters.Length = 0 Then sCounters = {Counter("Kitchen", "001", "12345678"), Counter("Garage", "002", "87654321")}
        File.WriteAllText(Path.Combine(DataFolder, "counters.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><counters>" & String.Concat(sCounters) & "</counters>")
        File.WriteAllText(Path.Combine(DataFolder, "settings.xml"), "<?xml version=""1.0"" encoding=""utf-8""?>" & _
            "<settings><com_port>COM1</com_port><com_speed>9600</com_speed><man>DEF</man></settings>")
        Return ShowForm()
    End Function

    Public Shared Function Counter(ByVal sAlias As String, ByVal sPrimary As String, ByVal sSecondary As String) As String
        Return "<counter ID=""" & sAlias & """><primary_adr>" & sPrimary & "</primary_adr><secondary_adr>" & sSecondary & "</secondary_adr></counter>"
    End Function

    Public Function CountersXml() As String
        Return File.ReadAllText(Path.Combine(DataFolder, "counters.xml"))
    End Function

    ' "primary secondary" of the counter in counters.xml, or Nothing
    Public Function StoredCounter(ByVal sAlias As String) As String
        Return XDocument.Load(Path.Combine(DataFolder, "counters.xml")).Root.Elements("counter") _
            .Where(Function(c) c.Attribute("ID").Value = sAlias) _
            .Select(Function(c) c.Element("primary_adr").Value & " " & c.Element("secondary_adr").Value).FirstOrDefault()
    End Function

    Public Shared Function Ctl(Of T As Control)(ByVal myForm As Form, ByVal sName As String) As T
        Return CType(myForm.Controls.Find(sName, True)(0), T)
    End Function

    ' Selects the tab that holds the button and clicks it
    Public Shared Sub Click(ByVal myForm As Form, ByVal sName As String)
        Dim myButton As Button = Ctl(Of Button)(myForm, sName)
        Dim myPage As Control = myButton.Parent
        While Not TypeOf myPage Is TabPage
            myPage = myPage.Parent
        End While
        Ctl(Of TabControl)(myForm, "TabControl1").SelectedTab = myPage
        myButton.PerformClick()
    End Sub

    ' Runs the action and answers the message boxes it shows with the results given, in order, then
    ' with OK; returns their texts
    Public Function Answering(ByVal myAction As Action, ByVal ParamArray nResults() As DialogResult) As List(Of String)
        SyncLock myAnswers
            myShown.Clear()
            myAnswers.Clear()
            Array.ForEach(nResults, AddressOf myAnswers.Enqueue)
        End SyncLock
        myAction()
        SyncLock myAnswers
            Return New List(Of String)(myShown)
        End SyncLock
    End Function

    ' Answers every message box, and the folder dialog with OK, so that none waits for a click
    Private Sub WatchMessageBoxes()
        Dim myTextField As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic) _
            .GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim myAnswered As New List(Of Form)
        Do
            Dim myOpen As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
            myAnswered.RemoveAll(Function(myBox) Not myOpen.Contains(myBox))
            For Each myBox As Form In myOpen.Where(Function(f) f.Modal And f.Visible).Except(myAnswered).ToList()
                Dim nResult As DialogResult = DialogResult.OK
                If myBox.GetType().DeclaringType Is GetType(MessageBox) Then
                    SyncLock myAnswers
                        If myAnswers.Count > 0 Then nResult = myAnswers.Dequeue()
                        myShown.Add(CStr(myTextField.GetValue(myBox)))
                    End SyncLock
                End If
                myAnswered.Add(myBox)
                myBox.BeginInvoke(New MethodInvoker(Sub() myBox.DialogResult = nResult))
            Next
            Thread.Sleep(50)
        Loop
    End Sub

End Class

<CollectionDefinition("Bus")>
Public Class BusCollection
    Implements ICollectionFixture(Of BusFixture)
End Class
