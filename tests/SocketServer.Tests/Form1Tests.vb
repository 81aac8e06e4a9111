Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The jobs of the M-Bus master, run through its window as a user runs them
<Collection("Bus")>
Public Class Form1Tests
    ''' <summary>
    ''' Holds the one BusFixture that xUnit shares across every test of the "Bus" collection. The
    ''' data folder, the socat links, the meter program and StandInLog therefore carry over from one
    ''' test to the next. A test that changes a meter on the line must set it back, as
    ''' MeterSettingsReachTheMeterAndTheCountersFile does.
    ''' </summary>
    Private ReadOnly myBus As BusFixture

    Public Sub New(ByVal myFixture As BusFixture)
        myBus = myFixture
    End Sub

    ''' <summary>
    ''' Controls.Find searches the whole control tree and the first match is taken. A name that
    ''' matches no control throws, which fails the test at the lookup instead of at a later
    ''' assertion.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal myForm As Form, ByVal sName As String) As T
        Return BusFixture.Ctl(Of T)(myForm, sName)
    End Function

    Private Shared Function Items(ByVal myList As ListBox) As List(Of String)
        ' Converts each item with CStr, so the list boxes read here are expected to hold strings,
        ' such as the status lines and the padded readings.
        Return myList.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
    End Function

    ' Runs the test on a Form1 loaded with the counters given, and closes it afterwards
    Private Sub WithForm(ByVal myTest As Action(Of SocketServer.Form1), ByVal ParamArray sCounters() As String)
        ' LoadForm rewrites counters.xml and settings.xml before showing the form, so changes to
        ' counters or settings never leak into the next test. With no counters given it writes
        ' Kitchen (001, 12345678) and Garage (002, 87654321).
        Dim myForm As SocketServer.Form1 = myBus.LoadForm(sCounters)
        ' The Finally closes the form even when an assertion inside myTest throws.
        Try
            myTest(myForm)
        Finally
            myForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StartCreatesTheDataFilesAndShowsTheTabs()
        ' With both data files gone, the form has to create them itself on start. ShowForm, unlike
        ' LoadForm, writes nothing first.
        File.Delete(Path.Combine(myBus.DataFolder, "counters.xml"))
        File.Delete(Path.Combine(myBus.DataFolder, "settings.xml"))
        Dim myForm As SocketServer.Form1 = myBus.ShowForm()
        Try
            Assert.True(File.Exists(Path.Combine(myBus.DataFolder, "counters.xml")))
            ' The form's own default is 2400 baud, not the 9600 that LoadForm writes, so finding
            ' 2400 shows the file came from the form.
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
                     ' Reads counters.xml from disk, so the saved entry is checked rather than
                     ' what the window shows. The primary address "003" is stored as typed.
                     Assert.Equal("003 11223344", myBus.StoredCounter("Hall"))

                     ' Selecting a counter fills the entry boxes, as the next assertion checks.
                     ' btnChangeCounter then works like btnNewCounter: one click to edit and one
                     ' to save.
                     Ctl(Of ComboBox)(f, "comboCounters").SelectedItem = "Hall"
                     Assert.Equal("11223344", Ctl(Of TextBox)(f, "txtS1Adr").Text)
                     Assert.Equal({"Counter changed."}, myBus.Answering(Sub()
                                                                            BusFixture.Click(f, "btnChangeCounter")
                                                                            Ctl(Of TextBox)(f, "txtS1Adr").Text = "11223355"
                                                                            BusFixture.Click(f, "btnChangeCounter")
                                                                        End Sub))
                     Assert.Equal("003 11223355", myBus.StoredCounter("Hall"))

                     ' Answering is given no results, so the watcher answers the removal question
                     ' with OK and the counter is deleted.
                     Ctl(Of ComboBox)(f, "comboCounters").SelectedItem = "Hall"
                     Assert.Equal({"Remove the selected counter?"}, myBus.Answering(Sub() BusFixture.Click(f, "btnDeleteCounter")))
                     Assert.Null(myBus.StoredCounter("Hall"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub CounterListRejectsBadOrRepeatedEntries()
        WithForm(Sub(f)
                     ' Taken before the loop, this snapshot is compared at the end to prove that
                     ' no rejected entry reached the file.
                     Dim sBefore As String = myBus.CountersXml()
                     ' Each row holds alias, primary, secondary and the one message expected.
                     ' "Kitchen" repeats an alias of the default list, and "001" repeats Kitchen's
                     ' primary address.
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
                                                                       ' Clicked while an entry is open, this cancels it
                                                                       ' without a further box; only one message per row is
                                                                       ' expected.
                                                                       BusFixture.Click(f, "btnDeleteCounter")   ' Cancel
                                                                   End Sub))
                     Next
                     Assert.Equal(sBefore, myBus.CountersXml())
                 End Sub)
    End Sub

    <Fact>
    Public Sub ExportAndImportCopyTheCountersFile()
        ' The export folder lies inside the fixture folder, so Dispose deletes it along with
        ' everything else.
        Dim sFolder As String = Path.Combine(myBus.Folder, "export")
        Directory.CreateDirectory(sFolder)
        WithForm(Sub(f)
                     ' Reached through reflection as a non-public instance property.
                     ' WatchMessageBoxes answers the folder dialog with OK, so the SelectedPath
                     ' set here is what the form uses.
                     Dim myDialog As FolderBrowserDialog = GetType(SocketServer.Form1).GetProperty("FolderBrowserDialog1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                     myDialog.SelectedPath = sFolder
                     Assert.Equal({"Counters file exported to:" & vbNewLine & sFolder}, myBus.Answering(Sub() BusFixture.Click(f, "btnExport")))
                     ' Replaces the exported file with one holding only Hall, so a successful
                     ' import must swap the whole list, not merge it.
                     File.WriteAllText(Path.Combine(sFolder, "counters.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><counters>" & BusFixture.Counter("Hall", "003", "11223344") & "</counters>")
                     Assert.Equal({"Counters file imported."}, myBus.Answering(Sub() BusFixture.Click(f, "btnImport")))
                     Assert.Equal({"Hall"}, Ctl(Of ComboBox)(f, "comboCounters").Items.Cast(Of String)())
                     ' A file that can't be read leaves the list as it was
                     File.WriteAllText(Path.Combine(sFolder, "counters.xml"), "<counters><counter/></counters>")
                     Assert.Equal({"The counters file could not be read."}, myBus.Answering(Sub() BusFixture.Click(f, "btnImport")))
                     Assert.Equal({"Hall"}, Ctl(Of ComboBox)(f, "comboCounters").Items.Cast(Of String)())
                 End Sub)
        ' Checked after the form has closed, this shows the import also wrote counters.xml in the
        ' data folder. The next LoadForm overwrites it again.
        Assert.Equal("003 11223344", myBus.StoredCounter("Hall"))
    End Sub

    <Fact>
    Public Sub ReadOutShowsTheMeterAndItsStatusMessages()
        WithForm(Sub(f)
                     ' Kitchen uses primary address 001, which the meter program on COM1 answers.
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("1P Analyzer default", Ctl(Of Label)(f, "lblInterfaceType").Text)
                     Assert.Equal("ABC", Ctl(Of Label)(f, "lblManufValue").Text)
                     Assert.Equal("Electricity", Ctl(Of Label)(f, "lblMediumValue").Text)
                     Assert.Equal("OK", Ctl(Of Label)(f, "lblStatusValue").Text)
                     Dim sReadings As List(Of String) = Items(Ctl(Of ListBox)(f, "lstReadings"))
                     ' Kitchen's RSP_UD yields nine lines. Each label is padded to 41 characters
                     ' before the value, so the value column lines up.
                     Assert.Equal(9, sReadings.Count)
                     Assert.Equal("Voltage L1-N (V)".PadRight(41) & "230.500", sReadings(3))

                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Garage"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("1P E-counter default", Ctl(Of Label)(f, "lblInterfaceType").Text)
                     ' Garage's list has exactly seven lines: five readings, then one line for
                     ' each status flag its meter reports.
                     Assert.Equal({"Status: phase L1 missing", "Status: phase L2 missing"}, Items(Ctl(Of ListBox)(f, "lstReadings")).Skip(5))
                 End Sub)
    End Sub

    <Fact>
    Public Sub SearchFindsTheMetersOneByOne()
        ' The search thread leaves the controls to the window's thread
        Control.CheckForIllegalCrossThreadCalls = True
        WithForm(Sub(f)
                     Dim myStart As Button = Ctl(Of Button)(f, "btnStartSearch")
                     ' The search thread stops at each meter that answers
                     Dim mySearch As Action = Sub()
                                                  BusFixture.Click(f, "btnStartSearch")
                                                  While Not myStart.Enabled
                                                      Application.DoEvents()
                                                      Threading.Thread.Sleep(50)
                                                  End While
                                              End Sub
                     ' The "Counter found." box is answered by the watcher. Only Garage (002) is
                     ' in the list, so meter 001 is found first and can be added under a new
                     ' alias.
                     Assert.Equal({"Counter found."}, myBus.Answering(mySearch))
                     Assert.Equal("001", Ctl(Of Label)(f, "lblSearchAdr").Text)
                     Assert.Equal("12345678", Ctl(Of Label)(f, "lblSearchSecondaryAdr").Text)
                     ' After a find, the start button reads Continue, and the next click resumes
                     ' the scan from there.
                     Assert.Equal("Continue", myStart.Text)
                     Ctl(Of TextBox)(f, "txtSearchAlias").Text = "Found"
                     Assert.Equal({"Counter added to the counter list."}, myBus.Answering(Sub() BusFixture.Click(f, "btnAddFoundCounter")))
                     Assert.Equal("001 12345678", myBus.StoredCounter("Found"))

                     ' The scan now reaches 002. Its primary address already belongs to Garage, so
                     ' adding it again is refused.
                     Assert.Equal({"Counter found."}, myBus.Answering(mySearch))
                     Assert.Equal("002", Ctl(Of Label)(f, "lblSearchAdr").Text)
                     Ctl(Of TextBox)(f, "txtSearchAlias").Text = "Again"
                     Assert.Equal({"This primary address is already present."}, myBus.Answering(Sub() BusFixture.Click(f, "btnAddFoundCounter")))
                     BusFixture.Click(f, "btnStopSearch")
                     Assert.Equal("Start", myStart.Text)
                 End Sub, BusFixture.Counter("Garage", "002", "87654321"))
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

    <Fact>
    Public Sub ReadOutRejectsAMissingAddressAndBadIntervals()
        WithForm(Sub(f)
                     ' Nowhere's primary address is "-", and the read is refused before anything
                     ' is sent.
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Nowhere"
                     Assert.Equal({"The counter has no primary address."}, myBus.Answering(Sub() BusFixture.Click(f, "btnReadOut")))
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     Ctl(Of CheckBox)(f, "chkRepeat").Checked = True
                     ' An empty text, a unit suffix, 0 and 3601 all fail, so only whole numbers
                     ' from 1 to 3600 pass.
                     For Each sEvery As String In {"", "1s", "0", "3601"}
                         Ctl(Of TextBox)(f, "txtEvery").Text = sEvery
                         Assert.Equal({"Invalid repeat interval: enter 1 to 3600 seconds."}, myBus.Answering(Sub() BusFixture.Click(f, "btnReadOut")))
                     Next
                     ' The button still reads Read, so no repeated reading was started by any
                     ' rejected interval.
                     Assert.Equal("Read", Ctl(Of Button)(f, "btnReadOut").Text)
                 End Sub, BusFixture.Counter("Kitchen", "001", "12345678"), BusFixture.Counter("Nowhere", "-", "11111111"))
    End Sub

    <Fact>
    Public Sub RepeatedReadingGoesOnUntilStoppedAndTestModeCountsFailures()
        WithForm(Sub(f)
                     Dim myStatus As ListBox = Ctl(Of ListBox)(f, "lstStatus")
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     Ctl(Of CheckBox)(f, "chkRepeat").Checked = True
                     Ctl(Of TextBox)(f, "txtEvery").Text = "1"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("Stop", Ctl(Of Button)(f, "btnReadOut").Text)
                     Dim dEnd As Date = Now.AddSeconds(10)
                     ' Waits for three polls, each marked by a "TX >> " line in the status list,
                     ' or for at most 10 seconds at the one-second interval.
                     While Items(myStatus).Where(Function(s) s = "TX >> ").Count() < 3 And Now < dEnd
                         Application.DoEvents()
                         Threading.Thread.Sleep(50)
                     End While
                     BusFixture.Click(f, "btnReadOut")
                     ' The button turns back to Read at once, but an exchange already under way
                     ' may still finish.
                     Assert.Equal("Read", Ctl(Of Button)(f, "btnReadOut").Text)
                     ' The reading under way ends, and no other follows
                     Threading.Thread.Sleep(1500)
                     Dim nPolls As Integer = Items(myStatus).Where(Function(s) s = "TX >> ").Count()
                     ' That exchange can add one poll, hence 3 or 4. The second wait then proves
                     ' that no further poll is scheduled.
                     Assert.InRange(nPolls, 3, 4)
                     Threading.Thread.Sleep(1500)
                     Assert.Equal(nPolls, Items(myStatus).Where(Function(s) s = "TX >> ").Count())

                     Ctl(Of CheckBox)(f, "chkRepeat").Checked = False
                     Ctl(Of CheckBox)(f, "chkTestMode").Checked = True
                     ' Address 009 gets no reply from the meter program, so test mode must count
                     ' one poll and one missing answer. The count comes with no message box.
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Absent"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("Baud: 9600   Polls: 1   No answer: 1   Data Link: 0   Others: 0", Ctl(Of Label)(f, "lblTestReport").Text)
                 End Sub, BusFixture.Counter("Kitchen", "001", "12345678"), BusFixture.Counter("Absent", "009", "11111111"))
    End Sub

    <Fact>
    Public Sub MonitorShowsTheFramesOfAnExchange()
        WithForm(Sub(f)
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     BusFixture.Click(f, "btnReadOut")
                     Dim sStatus As List(Of String) = Items(Ctl(Of ListBox)(f, "lstStatus"))
                     Dim nStart As Integer = sStatus.IndexOf("Start Communication.")
                     ' The request is REQ_UD2 to address 1: C 7B is 5B with the FCB bit 20 set,
                     ' and the checksum is 7B + 01 = 7C. The meter program masks the C field with
                     ' DF and so takes it as REQ_UD2.
                     Assert.Equal({"Start Communication.", "TX >> ", "10 7B 01 7C 16 ", "RX << "}, sStatus.Skip(nStart).Take(4))
                     ' L = 3E, or 62 body bytes. Then come C 08, A 01 and CI 72, and the secondary
                     ' 12345678 as BCD bytes least significant first (78 56 34 12). Manufacturer
                     ' ABC packs as ((1*32+2)*32+3) = 1091 = 0443, low byte first (43 04), then
                     ' version 01 and medium 02. The 15-byte fixed part leaves 47 record bytes.
                     Assert.StartsWith("68 3E 3E 68 08 01 72 78 56 34 12 43 04 01 02 ", sStatus(nStart + 4))
                     Assert.Equal("Stop Communication.", sStatus.Last())
                 End Sub)
    End Sub

    <Fact>
    Public Sub PortSettingsAreKept()
        WithForm(Sub(f)
                     Assert.Equal("COM1", Ctl(Of ComboBox)(f, "comboCOMPort").Text)
                     Assert.Equal("9600", Ctl(Of ComboBox)(f, "comboCOMBaudRate").Text)
                     ' Changing the combo boxes alone must store the port settings, since the
                     ' second form is opened with ShowForm, which writes no settings file.
                     Ctl(Of ComboBox)(f, "comboCOMPort").SelectedItem = "COM2"
                     Ctl(Of ComboBox)(f, "comboCOMBaudRate").SelectedItem = "19200"
                 End Sub)
        Dim myForm As SocketServer.Form1 = myBus.ShowForm()
        Try
            Assert.Equal("COM2", Ctl(Of ComboBox)(myForm, "comboCOMPort").Text)
            Assert.Equal("19200", Ctl(Of ComboBox)(myForm, "comboCOMBaudRate").Text)
        Finally
            myForm.Close()
        End Try
    End Sub

    ' Sends the setting chosen with the radio button and returns the messages shown
    Private Function SendSetting(ByVal f As Form, ByVal sOption As String, ByVal sInput As String, ByVal sValue As String) As List(Of String)
        Ctl(Of RadioButton)(f, sOption).Checked = True
        If Not sInput Is Nothing Then Ctl(Of Control)(f, sInput).Text = sValue
        Return myBus.Answering(Sub() BusFixture.Click(f, "btnSendCfgCmd"))
    End Function

    <Fact>
    Public Sub MeterSettingsReachTheMeterAndTheCountersFile()
        WithForm(Sub(f)
                     ' Garage is meter 002 with secondary address 87654321 in the meter program's
                     ' file.
                     Ctl(Of ComboBox)(f, "listConfigCounters").SelectedItem = "Garage"
                     Assert.Equal("87654321", Ctl(Of Label)(f, "lblCurSecondaryAdr").Text)
                     ' The secondary address is changed first, while the meter still answers at
                     ' primary address 2. The meter program prints the new value, and StandInLog
                     ' holds that line.
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetSecondaryAdr", "txtCfgS1Adr", "87654329"))
                     ' The counter file must now hold 005, zero-padded to three digits. The later
                     ' settings then reach the meter only if the form addresses it through the
                     ' stored primary address.
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetPrimaryAdr", "txtCfgPrimaryAdr", "5"))
                     Assert.Equal("005 87654329", myBus.StoredCounter("Garage"))
                     Assert.Contains("   secondary address 87654329", myBus.StandInLog)
                     Assert.Contains("   primary address 5", myBus.StandInLog)
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetDateTime", Nothing, Nothing))
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetBaudRate", "listCfgBaudRate", "9600"))
                     ' Back to the meter file's addresses
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetSecondaryAdr", "txtCfgS1Adr", "87654321"))
                     Assert.Equal({"Setting sent successfully."}, SendSetting(f, "lblSetPrimaryAdr", "txtCfgPrimaryAdr", "2"))
                     Assert.Equal("002 87654321", myBus.StoredCounter("Garage"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub MeterSettingsRejectBadValues()
        WithForm(Sub(f)
                     Ctl(Of ComboBox)(f, "listConfigCounters").SelectedItem = "Garage"
                     ' "x5" and "256" fail as A fields, while "251" is a valid byte that is
                     ' refused with a separate range message. The manufacturer must have three
                     ' letters.
                     Assert.Equal({"Invalid primary address (A field)."}, SendSetting(f, "lblSetPrimaryAdr", "txtCfgPrimaryAdr", "x5"))
                     Assert.Equal({"Invalid primary address"}, SendSetting(f, "lblSetPrimaryAdr", "txtCfgPrimaryAdr", "251"))
                     Assert.Equal({"Invalid primary address (A field)."}, SendSetting(f, "lblSetPrimaryAdr", "txtCfgPrimaryAdr", "256"))
                     Assert.Equal({"Invalid secondary address: 8 digits are required."}, SendSetting(f, "lblSetSecondaryAdr", "txtCfgS1Adr", "8765"))
                     Assert.Equal({"Invalid manufacturer string"}, SendSetting(f, "lblSetManufacturer", "txtCfgManufacturer", "DE"))
                 End Sub)
        ' No rejected value reached counters.xml, so Garage keeps its addresses.
        Assert.Equal("002 87654321", myBus.StoredCounter("Garage"))
    End Sub

    <Fact>
    Public Sub ProductionFileShowsManufacturerAndInterfaceType()
        ' An empty production.txt beside the program is enough to show the interface-type box. The
        ' Finally deletes it, so later forms start without it.
        Dim sProduction As String = Path.Combine(Application.StartupPath, "production.txt")
        File.WriteAllText(sProduction, "")
        Try
            WithForm(Sub(f)
                         Ctl(Of TabControl)(f, "TabControl1").SelectedIndex = 2
                         Assert.True(Ctl(Of GroupBox)(f, "boxSetInterfaceType").Visible)
                         Ctl(Of RadioButton)(f, "rbtnSetEmeter").Checked = True
                         ' The watcher answers the confirmation with OK, and the form then reports
                         ' success once the meter program has replied.
                         Assert.Equal({"Set the interface type?", "Command executed successfully."}, myBus.Answering(Sub() BusFixture.Click(f, "btnSetType")))
                         ' The meter program logs the frame it received. These bytes are the
                         ' ovs(287) text it accepts, ending in CR LF, which its ReadFrame reads up
                         ' to the LF.
                         Assert.Contains("RX 6F 76 73 28 32 38 37 29 0D 0A", myBus.StandInLog)

                         Ctl(Of RadioButton)(f, "lblSetManufacturer").Checked = True
                         Ctl(Of TextBox)(f, "txtCfgManufacturer").Text = "GHI"
                         Assert.Equal({"Manufacturer stored."}, myBus.Answering(Sub() BusFixture.Click(f, "btnStoreManufacturer")))
                     End Sub)
            ' Storing the manufacturer writes it into settings.xml as <man>.
            Assert.Contains("<man>GHI</man>", File.ReadAllText(Path.Combine(myBus.DataFolder, "settings.xml")))
        Finally
            File.Delete(sProduction)
        End Try
        Dim myForm As SocketServer.Form1 = myBus.LoadForm()
        Try
            Ctl(Of TabControl)(myForm, "TabControl1").SelectedIndex = 2
            ' Without production.txt, the same tab hides the box.
            Assert.False(Ctl(Of GroupBox)(myForm, "boxSetInterfaceType").Visible)
        Finally
            myForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CommandsAreSentAfterConfirmation()
        WithForm(Sub(f)
                     Ctl(Of ComboBox)(f, "listCmdCounters").SelectedItem = "Kitchen"
                     Ctl(Of CheckBox)(f, "chkResetActiveEnergy").Checked = True
                     Assert.Equal({"Reset the selected energies?", "Command executed successfully."}, myBus.Answering(Sub() BusFixture.Click(f, "btnResetEnergy")))
                     ' A SND_UD to address 1 (C 73, which is 53 with FCB, and CI 51). The checksum
                     ' is the low byte of 73+01+51+01+FF+13+01 = 1D9, so D9. The meter program
                     ' reads DIF 01, VIF FF, VIFE 13 and the one data byte. Its VIF is 7F, neither
                     ' 7A nor 79, so only E5 comes back.
                     Assert.Contains("RX 68 07 07 68 73 01 51 01 FF 13 01 D9 16", myBus.StandInLog)
                     Assert.Equal({"Initialise the counter (SND_NKE)?", "Command sent successfully."}, myBus.Answering(Sub() BusFixture.Click(f, "btnInit")))
                     Ctl(Of RadioButton)(f, "rbtnParPower").Checked = True
                     Assert.Equal({"Send the parameter set to the counter?", "Command executed successfully."}, myBus.Answering(Sub() BusFixture.Click(f, "btnParConfig")))
                     ' The data holds a six-byte record (DIF 06). The sum of C through the last
                     ' data byte is 4D2, giving checksum D2.
                     Assert.Contains("RX 68 0C 0C 68 73 01 51 06 FD 0B 02 00 00 FF FF FF D2 16", myBus.StandInLog)
                     Ctl(Of RadioButton)(f, "rbtnShort").Checked = True
                     Ctl(Of TextBox)(f, "txtCField").Text = "40"
                     Ctl(Of TextBox)(f, "txtAField").Text = "01"
                     ' A short frame with C 40 to address 01 is SND_NKE, which the meter program
                     ' answers with E5.
                     Assert.Equal({"Command sent successfully."}, myBus.Answering(Sub() BusFixture.Click(f, "btnSendGenericCmd")))
                 End Sub)
    End Sub

    <Fact>
    Public Sub CommandsCheckTheirFieldsAndCanBeCancelled()
        WithForm(Sub(f)
                     ' The meter program logs every frame it gets. An unchanged count at the end
                     ' therefore proves that none of these attempts reached the line.
                     Dim nSent As Integer = myBus.StandInLog.Count
                     Ctl(Of ComboBox)(f, "listCmdCounters").SelectedItem = "Nowhere"
                     Assert.Equal({"The counter has no primary address."}, myBus.Answering(Sub() BusFixture.Click(f, "btnInit")))
                     Ctl(Of ComboBox)(f, "listCmdCounters").SelectedItem = "Kitchen"
                     Assert.Equal({"Select at least one energy type."}, myBus.Answering(Sub() BusFixture.Click(f, "btnResetEnergy")))
                     ' Cancel on the confirmation means the SND_NKE is never sent.
                     Assert.Equal({"Initialise the counter (SND_NKE)?"}, myBus.Answering(Sub() BusFixture.Click(f, "btnInit"), DialogResult.Cancel))
                     ' Each row is a frame type, C, A, CI, data and the message expected. Each row
                     ' breaks a single field, so it checks the message for that field alone; "1FF"
                     ' has three hex digits for one byte.
                     For Each sField As String() In {({"rbtnLong", "40", "01", "51", "", "The data field is empty."}), _
                                                     ({"rbtnLong", "40", "01", "51", "01 1FF", "Invalid data field: one or two hex digits per byte."}), _
                                                     ({"rbtnControl", "40", "01", "5G", "", "Invalid CI field."}), _
                                                     ({"rbtnShort", "40", "1Z", "", "", "Invalid primary address (A field)."}), _
                                                     ({"rbtnShort", "", "01", "", "", "Invalid C field."})}
                         Ctl(Of RadioButton)(f, sField(0)).Checked = True
                         Ctl(Of TextBox)(f, "txtCField").Text = sField(1)
                         Ctl(Of TextBox)(f, "txtAField").Text = sField(2)
                         Ctl(Of TextBox)(f, "txtCIField").Text = sField(3)
                         Ctl(Of TextBox)(f, "txtDataField").Text = sField(4)
                         Assert.Equal({sField(5)}, myBus.Answering(Sub() BusFixture.Click(f, "btnSendGenericCmd")))
                     Next
                     Assert.Equal(nSent, myBus.StandInLog.Count)
                 End Sub, BusFixture.Counter("Kitchen", "001", "12345678"), BusFixture.Counter("Nowhere", "-", "11111111"))
    End Sub

    <Fact>
    Public Sub StorageWritesTheHeaderAndOneRowAReading()
        Dim sFile As String = Path.Combine(myBus.DataFolder, "Kitchen.csv")
        WithForm(Sub(f)
                     ' Comma makes decimal commas, with semicolons between fields as the expected
                     ' lines show. Storage writes to a file named after the alias in the data
                     ' folder.
                     Ctl(Of RadioButton)(f, "rbtnComma").Checked = True
                     BusFixture.Click(f, "btnStart")
                     Assert.Equal("Storage active", Ctl(Of Label)(f, "lblStorageState").Text)
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Kitchen"
                     BusFixture.Click(f, "btnReadOut")
                     BusFixture.Click(f, "btnStop")
                     ' This read comes after Stop and must not add a row, so the file holds just
                     ' the header and one reading.
                     BusFixture.Click(f, "btnReadOut")
                     Assert.Equal("Storage inactive", Ctl(Of Label)(f, "lblStorageState").Text)
                 End Sub)
        Dim sLines() As String = File.ReadAllLines(sFile)
        Assert.Equal(2, sLines.Length)
        Assert.Equal("Date;Time;Active Energy L1 T1, imp (kWh);Active Energy L1 T2, imp (kWh);Active Power L1 (kW);Voltage L1-N (V);" & _
                     "Current L1 (A);Power Factor cos phi L1;Frequency (Hz);Tariff;Status;", sLines(0))
        Assert.EndsWith(";12,345;1,234;1,000;230,500;5,000;0,95;50,000;1;0;", sLines(1))
    End Sub

    <Fact>
    Public Sub StorageEndsAtTheStopTimeWithoutARow()
        WithForm(Sub(f)
                     ' The storage window opened and closed a minute ago. The read that follows
                     ' must end storage on finding the stop time passed.
                     Ctl(Of CheckBox)(f, "chkEnable").Checked = True
                     Ctl(Of DateTimePicker)(f, "pickerStartTime").Value = Now.AddMinutes(-2)
                     Ctl(Of DateTimePicker)(f, "pickerStopTime").Value = Now.AddMinutes(-1)
                     BusFixture.Click(f, "btnStart")
                     ' While storage is armed the start button stays disabled, and it is enabled
                     ' again once the read has ended storage.
                     Assert.False(Ctl(Of Button)(f, "btnStart").Enabled)
                     Ctl(Of ComboBox)(f, "listReadCounters").SelectedItem = "Garage"
                     BusFixture.Click(f, "btnReadOut")
                     Assert.True(Ctl(Of Button)(f, "btnStart").Enabled)
                     Assert.Equal("Storage inactive", Ctl(Of Label)(f, "lblStorageState").Text)
                 End Sub)
        ' Storage ended without writing a row, and no header either, since the file does not
        ' exist.
        Assert.False(File.Exists(Path.Combine(myBus.DataFolder, "Garage.csv")))
    End Sub

End Class
