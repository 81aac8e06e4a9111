Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The jobs of the M-Bus master, run through its window as a user runs them
<Collection("Bus")>
Public Class Form1Tests
    Private ReadOnly myBus As BusFixture

    Public Sub New(ByVal myFixture As BusFixture)
        myBus = myFixture
    End Sub

    Private Shared Function Ctl(Of T As Control)(ByVal myForm As Form, ByVal sName As String) As T
        Return BusFixture.Ctl(Of T)(myForm, sName)
    End Function

    Private Shared Function Items(ByVal myList As ListBox) As List(Of String)
        Return myList.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
    End Function

    ' Runs the test on a Form1 loaded with the counters given, and closes it afterwards
    Private Sub WithForm(ByVal myTest As Action(Of SocketServer.Form1), ByVal ParamArray sCounters() As String)
        Dim myForm As SocketServer.Form1 = myBus.LoadForm(sCounters)
        Try
            myTest(myForm)
        Finally
            myForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StartCreatesTheDataFilesAndShowsTheTabs()
        File.Delete(Path.Combine(myBus.DataFolder, "counters.xml"))
        File.Delete(Path.Combine(myBus.DataFolder, "settings.xml"))
        Dim myForm As SocketServer.Form1 = myBus.ShowForm()
        Try
            Assert.True(File.Exists(Path.Combine(myBus.DataFolder, "counters.xml")))
            Assert.Contains("<com_speed>2400</com_speed>", File.ReadAllText(Path.Combine(myBus.DataFolder, "settings.xml")))
            Assert.Equal({"Counters", "Readings", "Config", "Command", "Monitor", "Storage"}, _
                Ctl(Of TabControl)(myForm, "TabControl1").TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))
            Assert.Equal("Select...", Ctl(Of ComboBox)(myForm, "comboCounters").Text)
        Finally
            myForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CounterListAddsChangesAndRemovesACounter()
        WithForm(Sub(f)
                     Assert.Equal({"Counter added."}, myBus.Answering(Sub()
                                                                          BusFixture.Click(f, "btnNewCounter")
                                                                          Ctl(Of TextBox)(f, "txtAliasName").Text = "Hall"
                                                                          Ctl(Of TextBox)(f, "txtPrimaryAdr").Text = "003"
                                                                          Ctl(Of TextBox)(f, "txtS1Adr").Text = "11223344"
                                                                          BusFixture.Click(f, "btnNewCounter")
                                                                      End Sub))
                     Assert.Equal("003 11223344", myBus.StoredCounter("Hall"))

                     Ctl(Of ComboBox)(f, "comboCounters").SelectedItem = "Hall"
                     Assert.Equal("11223344", Ctl(Of TextBox)(f, "txtS1Adr").Text)
                     Assert.Equal({"Counter changed."}, myBus.Answering(Sub()
                                                                            BusFixture.Click(f, "btnChangeCounter")
                                                                            Ctl(Of TextBox)(f, "txtS1Adr").Text = "11223355"
                                                                            BusFixture.Click(f, "btnChangeCounter")
                                                                        End Sub))
                     Assert.Equal("003 11223355", myBus.StoredCounter("Hall"))

                     Ctl(Of ComboBox)(f, "comboCounters").SelectedItem = "Hall"
                     Assert.Equal({"Remove the selected counter?"}, myBus.Answering(Sub() BusFixture.Click(f, "btnDeleteCounter")))
                     Assert.Null(myBus.StoredCounter("Hall"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub CounterListRejectsBadOrRepeatedEntries()
        WithForm(Sub(f)
                     Dim sBefore As String = myBus.CountersXml()
                     For Each sEntry As String() In {({"", "003", "11223344", "Enter an alias."}), _
                                                     ({"Hall", "003", "1122", "Invalid secondary address: 8 digits are required."}), _
                                                     ({"Kitchen", "003", "11223344", "This alias is already present."}), _
                                                     ({"Hall", "001", "11223344", "This primary address is already present."})}
                         Assert.Equal({sEntry(3)}, myBus.Answering(Sub()
                                                                       BusFixture.Click(f, "btnNewCounter")
                                                                       Ctl(Of TextBox)(f, "txtAliasName").Text = sEntry(0)
                                                                       Ctl(Of TextBox)(f, "txtPrimaryAdr").Text = sEntry(1)
                                                                       Ctl(Of TextBox)(f, "txtS1Adr").Text = sEntry(2)
                                                                       BusFixture.Click(f, "btnNewCounter")
                                                                       BusFixture.Click(f, "btnDeleteCounter")   ' Cancel
                                                                   End Sub))
                     Next
                     Assert.Equal(sBefore, myBus.CountersXml())
                 End Sub)
    End Sub

    <Fact>
    Public Sub ExportAndImportCopyTheCountersFile()
        Dim sFolder As String = Path.Combine(myBus.Folder, "export")
        Directory.CreateDirectory(sFolder)
        WithForm(Sub(f)
                     Dim myDialog As FolderBrowserDialog = GetType(SocketServer.Form1).GetProperty("FolderBrowserDialog1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                     myDialog.SelectedPath = sFolder
                     Assert.Equal({"Counters file exported to:" & vbNewLine & sFolder}, myBus.Answering(Sub() BusFixture.Click(f, "btnExport")))
                     File.WriteAllText(Path.Combine(sFolder, "counters.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><counters>" & BusFixture.Counter("Hall", "003", "11223344") & "</counters>")
                     Assert.Equal({"Counters file imported."}, myBus.Answering(Sub() BusFixture.Click(f, "btnImport")))
                     Assert.Equal({"Hall"}, Ctl(Of ComboBox)(f, "comboCounters").Items.Cast(Of String)())
                 End Sub)
        Assert.Equal("003 11223344", myBus.StoredCounter("Hall"))
    End Sub

    <Fact>
    Public Sub ReadOutShowsTheMeterAndItsStatusMessages()
        WithForm(Sub(f)
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("1P Analyzer default", Ctl(Of Label)(f, "lblInterfaceType").Text)
                     Assert.Equal("ABC", Ctl(Of Label)(f, "lblManufValue").Text)
                     Assert.Equal("Electricity", Ctl(Of Label)(f, "lblMediumValue").Text)
                     Assert.Equal("OK", Ctl(Of Label)(f, "lblStatusValue").Text)
                     Dim sReadings As List(Of String) = Items(Ctl(Of ListBox)(f, "lstReadings"))
                     Assert.Equal(9, sReadings.Count)
                     Assert.Equal("Voltage L1-N (V)".PadRight(41) & "230.500", sReadings(3))

                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Garage"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("1P E-counter default", Ctl(Of Label)(f, "lblInterfaceType").Text)
                     Assert.Equal({"Status: phase L1 missing", "Status: phase L2 missing"}, Items(Ctl(Of ListBox)(f, "lstReadings")).Skip(5))
                 End Sub)
    End Sub

End Class
