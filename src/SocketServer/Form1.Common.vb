' Manages the main window of an M-Bus master tool. It keeps a list of counters and the serial
' settings in two XML files, fills four counter lists from the first file, translates the
' controls, and writes bus traffic as hex lines into a status list. Form1_Load must run first: it
' picks the data folder, creates default counters.xml and settings.xml when they are absent, wires
' the timers and the myMBus events, then reads the settings and fills the lists. CountersXml is
' the shared path that FillInCounterLists and GetCounterRecord load, and import points it briefly
' at another file to test it. Frames from myMBus reach UpdateStatus, which moves calls from other
' threads onto the window's thread.
Imports Microsoft.Win32
Imports DataLayer.Utils
Imports System.Threading
Imports System.Text
Imports System.Timers
Imports System.IO

Namespace SocketServer
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Global Variables "

    ' Variable dichiarate a livello di modulo
    Private WithEvents moRS232 As Rs232 ' Gestore della seriale

#End Region

#Region "Proprieta'"

    ' Stringhe con il path dove leggere/scrivere i dati dell'applicazione e il nome del file xml
    Public Property PathXml() As String
        Get
            ' Folder that holds counters.xml and settings.xml. Form1_Load sets it from the
            ' registry or from the startup folder before any XML file is touched.
            Return _PathXml
        End Get
        Set(ByVal Value As String)
            _PathXml = Value
        End Set
    End Property
    Public Property CountersXml() As String
        Get
            ' Full path of the counters file. FillInCounterLists and GetCounterRecord load
            ' whatever path this holds at the moment of the call, which is why btnImport_Click can
            ' test another file by swapping it.
            Return _CountersXml
        End Get
        Set(ByVal Value As String)
            _CountersXml = Value
        End Set
    End Property

    ' Appoggio per l'indirizzo secondario dell'M-Bus
    Public Property SecondaryAdr() As String
        Get
            Return _SecondaryAdr
        End Get
        Set(ByVal Value As String)
            _SecondaryAdr = Value
        End Set
    End Property
#End Region

#Region " Form Controls Methods "

    ''' <summary>
    ''' Returns False and shows an error when the counters file is gone, and True otherwise.
    ''' </summary>
    Private Function CheckCountersXml() As Boolean

        ' File xml non trovato
        If Not File.Exists(CountersXml) Then
            MsgBox(myMsg.GetString(17), MsgBoxStyle.Critical)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Accepts only a non-empty string whose characters are all hex digits 0-9, a-f or A-F. "1A2b"
    ''' passes, while "" and "12G4" fail. Comparing Length with Nothing is comparing it with 0, so
    ''' an empty field is rejected.
    ''' </summary>
    Private Function CheckHexField(ByVal sField As String) As Boolean

        Dim cnt As Integer

        ' Campo non definito
        If sField.Length = Nothing Then
            Return False
        End If

        ' Controllo i caratteri del campo
        For cnt = 0 To sField.Length - 1
            If Not Uri.IsHexDigit(sField.Chars(cnt)) Then
                Return False
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Accepts exactly eight characters that Char.IsNumber counts as numeric. "12345678" passes,
    ''' and "1234567" or "1234567A" fail. Char.IsNumber also accepts Unicode numerals beyond ASCII
    ''' 0-9.
    ''' </summary>
    Private Function CheckSecAdrField(ByVal sField As String) As Boolean

        Dim cnt As Integer

        If sField.Length = 8 Then
            ' Controllo i caratteri del campo
            For cnt = 0 To 7
                If Not Char.IsNumber(sField.Chars(cnt)) Then
                    Return False
                End If
            Next
        Else
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Writes the direction tag as its own status line, then the first nLength bytes of the buffer
    ''' as two-digit uppercase hex pairs, 16 per line. For bytes 5, 163 and 16 the text is "05 A3 10
    ''' ". Twenty bytes give one line of 16 pairs and one of 4.
    ''' </summary>
    Private Sub DumpHexString(ByVal bsBuffer As Byte(), ByVal nLength As Integer, ByVal sDirection As String)

        Dim sBuffer As String
        Dim cnt As Integer

        UpdateStatus(sDirection)

        For cnt = 0 To nLength - 1
            ' ToString("X") gives a single digit for values below 16, so a leading "0" keeps every
            ' byte two characters wide.
            sBuffer &= IIf(bsBuffer(cnt).ToString("X").Length = 1, "0", "") & bsBuffer(cnt).ToString("X") & " "
            ' Sends the line after every 16th byte and starts a new one. The check after the loop
            ' then sends any shorter remainder.
            If (cnt + 1) Mod 16 = 0 Then
                UpdateStatus(sBuffer)
                sBuffer = ""
            End If
        Next

        If sBuffer.Length > 0 Then
            UpdateStatus(sBuffer)
        End If

    End Sub

    ''' <summary>
    ''' Reloads the counters file and gives the same item list to all four counter selectors: the
    ''' counters page, readings, commands and configuration. Each child of the root element adds the
    ''' value of its first attribute, in file order, and duplicates are kept. Load throws on a
    ''' missing or malformed file, and btnImport_Click relies on that to reject a bad import.
    ''' </summary>
    Private Sub FillInCounterLists()

        Dim lstCurrent(3) As ComboBox        ' Array di ComboBox
        Dim xmlDoc As System.Xml.XmlDocument ' Documento xml
        Dim cnt As Integer                   ' Indice generico

        ' Carico l'array di ComboBox
        lstCurrent(0) = comboCounters
        lstCurrent(1) = listReadCounters
        lstCurrent(2) = listCmdCounters
        lstCurrent(3) = listConfigCounters

        ' Carico nell'oggetto Xml il file dei contatori
        xmlDoc = New System.Xml.XmlDocument
        xmlDoc.Load(CountersXml)

        ' Rimuovo il testo predefinito nelle liste
        For cnt = 0 To 3
            ' Clearing first makes each call a full rebuild, so calling this after every add,
            ' change or delete cannot leave stale entries.
            lstCurrent(cnt).Items.Clear()
            lstCurrent(cnt).Text = myMsg.sSelect
        Next

        ' Scorro tutti gli elementi
        Dim xmlNode As System.Xml.XmlNode ' elementi del documento
        For Each xmlNode In xmlDoc.DocumentElement.ChildNodes
            For cnt = 0 To 3
                ' Item(0) is the first attribute by position, not by name, so the order of
                ' attributes in the file decides what is shown.
                lstCurrent(cnt).Items.Add(xmlNode.Attributes.Item(0).Value)
            Next
        Next

    End Sub

#End Region

#Region " Form Events Methods "

    ' Routine associata all'evento che avviene alla chiusura
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The result of the save is not checked, so the form closes even if settings.xml could not
        ' be written.
        SetSettings()                                           ' Salvataggio settings

    End Sub

    ' Routine associata all'evento Load
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim objRegistry As RegistryKey  ' Puntatore al registro di sistema
        Dim nMedia, nCount As Integer ' Indici generici
        Dim sCountersFile As StreamWriter ' File dei contatori
        Dim productionFile As String
        Dim customName As String

        ' Set the current culture
        sCurrentCulture = Application.CurrentCulture.Name
        ' The culture is set on myMBus and myMsg before anything else, because every later label,
        ' message and storage header is taken in that language.
        myMBus.Language = sCurrentCulture
        myMsg.Language = sCurrentCulture
        myMsg.SetLabels()

        ' Accede al registro di sistema per prendere il path dell'applicazione
        objRegistry = Registry.LocalMachine.OpenSubKey("Software\\Dordanor\\M-Bus Master")
        ' With no registry key the program keeps its data next to the executable. With a key, the
        ' stored Path must name an existing folder, or the program shows an error and quits
        ' without loading anything more.
        If IsNothing(objRegistry) Then
            PathXml = Application.StartupPath
        Else
            PathXml = CStr(objRegistry.GetValue("Path"))
            If (PathXml = "") Or (Not Directory.Exists(PathXml)) Then
                MsgBox(myMsg.GetString(39), MsgBoxStyle.Critical)
                Application.Exit()
                Exit Sub
            End If
            customName = CStr(objRegistry.GetValue("Customer"))
            ' MODIFICARE SE INTRODOTTO NUOVO CLIENTE!! NUMBER 2
            Select Case customName
                Case "Dordanor", "dordanor"
                    picDordanor.Visible = True
                Case "alsara", "Alsara"
                    picAlsara.Visible = True
                Case "siemens", "Siemens"
                    picSiemens.Visible = True
                Case "lanvovex", "Lanvovex"
                    picLanvovex.Visible = True
            End Select
        End If

        productionFile = Application.StartupPath + "\production.txt"
        ' SET VISIBLE FOR MANUFACTURE
        If (File.Exists(productionFile)) Then
            lblSetManufacturer.Visible = True
            txtCfgManufacturer.Visible = True
            btnStoreManufacturer.Visible = True
            boxSetInterfaceType.Visible = True

        Else
            lblSetManufacturer.Visible = False
            txtCfgManufacturer.Visible = False
            btnStoreManufacturer.Visible = False
            boxSetInterfaceType.Visible = False
        End If


        ' Set the timers
        myStorageTimer = New System.Timers.Timer(60000)    ' Un minuto
        ' The storage timer fires every minute with AutoReset on. Its Elapsed handler has no
        ' SynchronizingObject here, so it runs on a pool thread.
        AddHandler myStorageTimer.Elapsed, AddressOf StorageTimeout
        myStorageTimer.AutoReset = True
        myReadingTimer = New System.Timers.Timer(10000)    ' Dieci secondi
        AddHandler myReadingTimer.Elapsed, AddressOf ReadingTimeout
        ' The reading timer is one-shot: it fires once, ten seconds after each start, and stays
        ' stopped until it is started again.
        myReadingTimer.AutoReset = False
        ' Each reading fills the controls, so it runs on the window's thread
        myReadingTimer.SynchronizingObject = Me
        AddHandler myMBus.MsgReceived, AddressOf MsgReceived
        AddHandler myMBus.MsgSent, AddressOf MsgSent
        ' Diagnostic text from myMBus goes straight to UpdateStatus, and raw frames go through
        ' MsgReceived and MsgSent to be dumped as hex.
        AddHandler myMBus.MsgDiagnostic, AddressOf UpdateStatus

        ' Apre/crea il file xml dei contatori
        CountersXml = PathXml & "\counters.xml"
        ' An empty root element is enough for FillInCounterLists, so a first run shows empty lists
        ' instead of failing on a missing file.
        If Not File.Exists(CountersXml) Then
            sCountersFile = File.CreateText(CountersXml)
            sCountersFile.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            sCountersFile.WriteLine("<counters>")
            sCountersFile.WriteLine("</counters>")
            sCountersFile.Close()
        End If

        ' Apre/crea il file xml dell'applicazione
        If Not File.Exists(PathXml & "\settings.xml") Then
            ' These defaults are the same values that GetSettings falls back on when an element is
            ' missing.
            sCountersFile = File.CreateText(PathXml & "\settings.xml")
            sCountersFile.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            sCountersFile.WriteLine("<settings>")
            sCountersFile.WriteLine("  <com_port>COM1</com_port>")
            sCountersFile.WriteLine("  <com_speed>2400</com_speed>")
            sCountersFile.WriteLine("  <man>DORDANOR</man>")
            sCountersFile.WriteLine("</settings>")
            sCountersFile.Close()
        End If

        ' Set various labels
        SetLabels()

        ' Creo le array con i nomi delle colonne per il file di testo
        For nMedia = 0 To MAX_PROFILES - 1
            ' Carica dal file la lista id-->allarme
            myMBus.SetProfile(nMedia)
            ' One header string is built per profile. It starts with the localised date and time
            ' columns, then adds each quantity name until GetQuantity returns "---". Two
            ' quantities "E" and "P" give "Date;Time;E;P;" for English.
            nCount = 0
            Select Case sCurrentCulture
                Case "it-IT"
                    sStorageHeaders(nMedia) = "Data;Ora;"
                Case "de-DE"
                    sStorageHeaders(nMedia) = "Datum;Zeit;"
                Case Else
                    sStorageHeaders(nMedia) = "Date;Time;"
            End Select

            ' CHIAMATA ESTERNA AL DATALAYER PER CARICARE LA LISTA
            ' DEGLI INDICI PER IL DATABASE
            While myMBus.GetQuantity(nCount) <> "---"
                ' RTrim removes trailing padding from each name, and every column, including the
                ' last, ends with a semicolon.
                sStorageHeaders(nMedia) += RTrim(myMBus.GetQuantity(nCount)) + ";"
                nCount += 1
            End While
        Next

        ' Legge le impostazioni di sistema
        GetSettings()

        ' GetSettings has just filled sManufacturer, so the box shows the value read from
        ' settings.xml or the default.
        txtCfgManufacturer.Text = sManufacturer
        ' Caricamento della lista dei contatori
        FillInCounterLists()

        ' Clean-up interfaccia
        CleanUpCounterPage()

        ' Set ready    
        UpdateStatus("Ready")

        ' Set dei controlli
        SetRPanelControls(True)
        ' Starts the counters page in the CPANEL_NEW state, which the Change and Delete buttons
        ' test before acting.
        SetCPanelControls(CPANEL_NEW, False, False, True, False, False)

    End Sub

#End Region

#Region " RS232 Methods "

    Private Sub MsgReceived(ByVal myBuffer As Byte(), ByVal nLength As Integer)
        ' Only the first nLength bytes count as received, so the buffer may be longer than the
        ' frame.
        DumpHexString(myBuffer, nLength, "RX << ")
    End Sub

    Private Sub MsgSent(ByVal myBuffer As Byte())
        ' A sent frame is dumped whole, so its array length is its frame length.
        DumpHexString(myBuffer, myBuffer.Length, "TX >> ")
    End Sub

#End Region

#Region " xml Methods "

    ' Metodo di lettura di un record del contatore
    Private Function GetCounterRecord(ByVal idDevice As String, _
        ByRef sPrimaryAdr As String, _
        ByRef sSecondaryAdr As String) As Boolean

        ' Finds the counter whose ID attribute equals idDevice and returns its addresses through
        ' the ByRef parameters. Elements without an ID attribute are skipped. If none matches,
        ' xmlThis stays Nothing, the first access inside the Try throws, and the function returns
        ' False.
        Dim xmlDoc As System.Xml.XmlDocument ' Documento xml

        xmlDoc = New System.Xml.XmlDocument
        xmlDoc.Load(CountersXml)
        Dim xmlRoot As System.Xml.XmlNode = xmlDoc.DocumentElement
        Dim xmlThis As System.Xml.XmlNode = Nothing

        For Each xmlCounter As System.Xml.XmlNode In xmlRoot.SelectNodes("counter")
            If Not xmlCounter.Attributes("ID") Is Nothing AndAlso xmlCounter.Attributes("ID").Value = idDevice Then
                xmlThis = xmlCounter
                Exit For
            End If
        Next

        Try
            If xmlThis.Item("primary_adr").InnerXml <> "-" Then
                ' A numeric primary address is padded to three digits, "5" becoming "005". "-"
                ' passes through unchanged, and any other text fails CInt and makes the function
                ' return False.
                sPrimaryAdr = Format(CInt(xmlThis.Item("primary_adr").InnerXml), "000")
            Else
                sPrimaryAdr = "-"
            End If
            sSecondaryAdr = xmlThis.Item("secondary_adr").InnerXml
            ' An 11-character address is taken as four digit pairs with one separator between each
            ' pair, and the separators are removed. "12 34 56 78" becomes "12345678". Any other
            ' length is returned as stored.
            If (sSecondaryAdr.Length = 11) Then
                sSecondaryAdr = sSecondaryAdr.Substring(0, 2) + sSecondaryAdr.Substring(3, 2) + sSecondaryAdr.Substring(6, 2) + sSecondaryAdr.Substring(9, 2)
            End If

        Catch
            Return False
        End Try

        Return True

    End Function

    ' Metodo di lettura delle impostazioni di sistema
    Private Function GetSettings() As Boolean

        ' Load is outside the Try, so a missing or malformed settings.xml throws to the caller.
        ' Only missing elements fall back to the defaults COM1, 2400 and the built-in
        ' manufacturer, and that fallback returns False.
        Dim xmlDoc As System.Xml.XmlDocument ' Documento xml
        xmlDoc = New System.Xml.XmlDocument
        xmlDoc.Load(PathXml & "\settings.xml")
        Dim xmlRoot As System.Xml.XmlNode = xmlDoc.DocumentElement

        Try
            comboCOMPort.Text = xmlRoot.Item("com_port").InnerText
            comboCOMBaudRate.Text = xmlRoot.Item("com_speed").InnerText
            sManufacturer = xmlRoot.Item("man").InnerText
        Catch
            comboCOMPort.Text = "COM1"
            comboCOMBaudRate.Text = "2400"
            sManufacturer = "DORDANOR"
            Return False
        End Try

        Return True

    End Function

    ' Metodo di salvataggio delle impostazioni di sistema
    Private Function SetSettings() As Boolean

        ' Rewrites settings.xml with the current port, speed and manufacturer. RemoveAll also
        ' drops any attributes on the root and any element this code does not write. Any failure,
        ' including loading the file, is swallowed and returns False.
        Dim xmlDoc As System.Xml.XmlDocument ' Documento xml
        Dim xmlElement As System.Xml.XmlElement ' Elemento xml

        Try
            xmlDoc = New System.Xml.XmlDocument
            ' Load data from Xml file
            xmlDoc.Load(PathXml & "\settings.xml")

            ' Kill the previous settings
            xmlDoc.DocumentElement.RemoveAll()

            ' Aggiungo la porta COM
            xmlElement = xmlDoc.CreateElement("com_port")
            ' InnerText escapes "<" and "&", so any text is kept as it is.
            xmlElement.InnerText = comboCOMPort.Text
            xmlDoc.DocumentElement.AppendChild(xmlElement)

            xmlElement = xmlDoc.CreateElement("com_speed")
            xmlElement.InnerText = comboCOMBaudRate.Text
            xmlDoc.DocumentElement.AppendChild(xmlElement)

            xmlElement = xmlDoc.CreateElement("man")
            xmlElement.InnerText = sManufacturer ' MODIFICARE SE INTRODOTTO NUOVO FILTRO! NUMBER 8
            xmlDoc.DocumentElement.AppendChild(xmlElement)

            ' Save data to Xml
            xmlDoc.Save(PathXml & "\settings.xml")
        Catch
            Return False
        End Try

        Return True

    End Function

#End Region

#Region " Common Methods "

    ''' <summary>
    ''' Sets the tooltip timing in milliseconds, clears every value label so no stale counter data
    ''' shows at start, and copies the localised text from myMsg onto each control. myMsg.Language
    ''' must already be set, which Form1_Load does first.
    ''' </summary>
    Private Sub SetLabels()

        ' Impostazione dei tooltip
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 200
        ToolTip1.ReshowDelay = 500

        ' Pulizia delle etichette dei valori
        lblCurPrimaryAdr.Text = ""
        lblCurSecondaryAdr.Text = ""
        lblReadPrimaryAdr.Text = ""
        lblReadSecondaryAdr.Text = ""
        lblManufValue.Text = ""
        lblStatusValue.Text = ""
        lblVersionValue.Text = ""
        lblMediumValue.Text = ""
        lblCmdPrimaryAdr.Text = ""
        lblCmdSecondaryAdr.Text = ""
        lblInterfaceType.Text = ""

        ' Testi nella lingua corrente
        Me.Text = myMsg.Title
        tabCounters.Text = myMsg.tabCounters
        tabReadings.Text = myMsg.tabReadings
        tabConfig.Text = myMsg.tabConfig
        tabCommand.Text = myMsg.tabCommand
        tabMonitor.Text = myMsg.tabMonitor
        tabStorage.Text = myMsg.tabStorage
        lblCounterList.Text = myMsg.lblCounterList
        lblAliasName.Text = myMsg.lblAliasName
        lblPrimaryAdr.Text = myMsg.lblPrimaryAdr
        ' The secondary-address label takes the interface ID text, as the search panel does below.
        lblSecondaryAdr.Text = myMsg.lblInterfaceID
        btnImport.Text = myMsg.btnImport
        btnExport.Text = myMsg.btnExport
        boxManagement.Text = myMsg.boxManagement
        boxCountersList.Text = myMsg.boxCountersList
        comboCounters.Text = myMsg.sSelect
        boxSearch.Text = myMsg.boxSearch
        lblSearchTesting.Text = myMsg.lblSearchTesting
        lblSearchInterfaceID.Text = myMsg.lblInterfaceID
        lblSearchAlias.Text = myMsg.lblAliasName
        btnStartSearch.Text = myMsg.btnStart
        btnStopSearch.Text = myMsg.btnStop
        btnAddFoundCounter.Text = myMsg.btnAdd
        lblDetails.Text = myMsg.lblDetails
        lblManuf.Text = myMsg.lblManuf
        lblStatus.Text = myMsg.lblStatus
        lblVersion.Text = myMsg.lblVersion
        lblMedium.Text = myMsg.lblMedium
        lblRepeat.Text = myMsg.lblRepeat
        lblEvery.Text = myMsg.lblEvery
        listReadCounters.Text = myMsg.sSelect
        lblCOMPort.Text = myMsg.lblCOMPort
        lblCOMBaudRate.Text = myMsg.lblCOMBaudRate
        lblSetPrimaryAdr.Text = myMsg.lblSetPrimaryAdr
        lblSetSecondaryAdr.Text = myMsg.lblSetSecondaryAdr
        lblSetBaudRate.Text = myMsg.lblSetBaudRate
        lblSetDateTime.Text = myMsg.lblSetDateTime
        lblSetManufacturer.Text = myMsg.lblSetManufacturer
        lblCfgCurInfo.Text = myMsg.lblCfgCurInfo
        boxCounterSettings.Text = myMsg.boxCounterSettings
        boxPCCom.Text = myMsg.boxPCCom
        btnSendCfgCmd.Text = myMsg.btnSend
        btnStoreManufacturer.Text = myMsg.btnStore
        lblCField.Text = myMsg.lblCField
        lblAField.Text = myMsg.lblAField
        lblCIField.Text = myMsg.lblCIField
        lblDataField.Text = myMsg.lblDataField
        chkResetActiveEnergy.Text = myMsg.lblActiveEnergy
        chkResetReactiveEnergy.Text = myMsg.lblReactiveEnergy
        lblCmdDetails.Text = myMsg.lblCmdDetails
        lblInit.Text = myMsg.lblInit
        btnSendGenericCmd.Text = myMsg.btnSend
        btnResetEnergy.Text = myMsg.btnReset
        btnInit.Text = myMsg.btnInit
        btnParConfig.Text = myMsg.btnParConfig
        boxEnergy.Text = myMsg.boxEnergy
        boxMaintenance.Text = myMsg.boxMaintenance
        boxMBusCommand.Text = myMsg.boxMBusCommand
        boxParameterSet.Text = myMsg.boxParameterSet
        rbtnParEnergy.Text = myMsg.chkParEnergy
        rbtnParPower.Text = myMsg.chkParPower
        rbtnParAll.Text = myMsg.chkParAll
        lblStorageState.Text = myMsg.sStorageInactive
        lblStartStorage.Text = myMsg.lblStartStorage
        lblStopStorage.Text = myMsg.lblStopStorage
        lblDecSeparator.Text = myMsg.lblDecSeparator
        btnStart.Text = myMsg.btnStart
        btnStop.Text = myMsg.btnStop
        chkEnable.Text = myMsg.btnEnable
        rbtnComma.Text = myMsg.rbtnComma
        rbtnDot.Text = myMsg.rbtnDot
        boxAdvancedSettings.Text = myMsg.boxAdvancedSettings

    End Sub

    ''' <summary>
    ''' An empty secondary address resets the readings, configuration and command pages: labels are
    ''' cleared, options unticked, and inputs and buttons disabled. Otherwise only the pages whose
    ''' selector currently shows sAlias get the new addresses, so a page showing another counter is
    ''' left alone.
    ''' </summary>
    Private Sub UpdatePages(ByVal sAlias As String, _
        ByVal sPrimaryAdr As String, _
        ByVal sSecondaryAdr As String)

        If sSecondaryAdr = "" Then
            lblCurPrimaryAdr.Text = ""
            lblCurSecondaryAdr.Text = ""
            Me.lblSetPrimaryAdr.Checked = False
            Me.lblSetSecondaryAdr.Checked = False
            Me.lblSetBaudRate.Checked = False
            Me.lblSetDateTime.Checked = False
            Me.lblSetManufacturer.Checked = False
            Me.lblSetPrimaryAdr.Enabled = False
            Me.lblSetSecondaryAdr.Enabled = False
            Me.lblSetBaudRate.Enabled = False
            Me.lblSetDateTime.Enabled = False
            Me.lblSetManufacturer.Enabled = False
            Me.txtCfgPrimaryAdr.Enabled = False
            Me.txtCfgS1Adr.Enabled = False
            Me.listCfgBaudRate.Enabled = False
            Me.pickerCfgDateTime.Enabled = False
            Me.txtCfgManufacturer.Enabled = False
            Me.btnStoreManufacturer.Enabled = False
            Me.btnSendCfgCmd.Enabled = False
            lblReadPrimaryAdr.Text = ""
            lblReadSecondaryAdr.Text = ""
            lblManufValue.Text = ""
            lblMediumValue.Text = ""
            lblVersionValue.Text = ""
            lblStatusValue.Text = ""
            btnReadOut.Enabled = False
            lstReadings.Items.Clear()
            lblCmdPrimaryAdr.Text = ""
            lblCmdSecondaryAdr.Text = ""
            Me.boxEnergy.Enabled = False
            Me.boxParameterSet.Enabled = False
            Me.boxMaintenance.Enabled = False
        Else
            ' Each page is compared on its own, so one counter selected on several pages updates
            ' all of them.
            If sAlias = listConfigCounters.Text Then
                lblCurPrimaryAdr.Text = sPrimaryAdr
                lblCurSecondaryAdr.Text = sSecondaryAdr
            End If
            If sAlias = listReadCounters.Text Then
                lblReadPrimaryAdr.Text = sPrimaryAdr
                lblReadSecondaryAdr.Text = sSecondaryAdr
            End If
            If sAlias = listCmdCounters.Text Then
                lblCmdPrimaryAdr.Text = sPrimaryAdr
                lblCmdSecondaryAdr.Text = sSecondaryAdr
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one line to the status list and selects it, which scrolls the list to the newest entry.
    ''' </summary>
    Private Sub UpdateStatus(ByVal t As String)

        ' A search sends its frames from its own thread; the list is filled on the window's thread
        If lstStatus.InvokeRequired Then
            ' Invoke blocks until the window's thread has run the same method again. On that
            ' thread InvokeRequired is False, so the line is added there and the thread that
            ' called only returns.
            lstStatus.Invoke(New StatusInvoker(AddressOf UpdateStatus), t)
            Exit Sub
        End If
        lstStatus.Items.Add(t)
        lstStatus.SetSelected(lstStatus.Items.Count - 1, True)

    End Sub

    ''' <summary>
    ''' Shows the current baud rate and the test counters on one line. Each call reads the counters
    ''' as they are at that moment.
    ''' </summary>
    Private Sub UpdateTestReport()

        lblTestReport.Text = "Baud: " + comboCOMBaudRate.Text + "   " + _
            "Polls: " + nTestPolls.ToString + "   " + _
            "No answer: " + nTestNoAnswer.ToString + "   " + _
            "Data Link: " + nTestDataLink.ToString + "   " + _
            "Others: " + nTestOthers.ToString
    End Sub

#End Region


#Region "Finestra Counters"

#Region "Eventi"

    ' Routine associata alla pressione del bottone Change
    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeCounter.Click

        ' MODIFICARE bnCPanelState SE INTRODOTTO NUOVO CLIENTE! NUMBER 7 (REGISTRATA DA mylanguage.xml)
        Select Case nCPanelState
            ' The button works in two steps. In CPANEL_NEW it only switches the panel to
            ' CPANEL_CHANGE for editing, with the second flag depending on whether the primary
            ' address is empty. In CPANEL_CHANGE it checks and saves.
            Case CPANEL_NEW
                ' Di base uno strumento può non avere indirizzo secondario
                If txtPrimaryAdr.Text = "" Then
                    SetCPanelControls(CPANEL_CHANGE, True, True, False, True, True)
                Else
                    SetCPanelControls(CPANEL_CHANGE, True, False, False, True, True)
                End If
            Case CPANEL_CHANGE
                ' Controlli di campo
                If txtAliasName.Text = "" Then
                    MsgBox(myMsg.GetString(11), MsgBoxStyle.Critical)
                    Exit Sub
                End If
                ' CheckHexField rejects an empty field, so a change cannot be saved without an
                ' interface ID in hex.
                If Not CheckHexField(txtS1Adr.Text) Then
                    MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical)
                    Exit Sub
                End If

                ' When the update fails the handler stops and leaves the panel in the editing
                ' state, so the user can correct the values.
                If Not UpdateCountersXml(XML_CHANGE, comboCounters.SelectedItem, txtAliasName.Text, txtPrimaryAdr.Text, txtS1Adr.Text) Then
                    Exit Sub
                End If

                ' Avviso di aggiornamento eseguito
                MsgBox(myMsg.GetString(10), MsgBoxStyle.Information)

                ' Set the controls
                CleanUpCounterPage()
                ' After a save the panel goes back to CPANEL_NEW, the other pages are reset
                ' through the empty address, and all four lists are rebuilt from the file.
                SetCPanelControls(CPANEL_NEW, False, False, True, False, False)
                ' Aggiornamento delle pagine
                UpdatePages(comboCounters.SelectedItem, "", "")
                ' Caricamento della lista dei contatori
                FillInCounterLists()

        End Select

    End Sub

    ' Routine associata alla pressione del bottone Delete
    Private Sub btnDeleteCounter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCounter.Click

        ' Deletion is offered only outside editing, and the user must confirm it. In every case
        ' the panel is returned to CPANEL_NEW and cleaned.
        If nCPanelState = CPANEL_NEW Then
            If MsgBox(myMsg.GetString(14), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
                ' Aggiornamento record in memoria
                If Not UpdateCountersXml(XML_REMOVE, comboCounters.SelectedItem, "", "", "") Then
                    Exit Sub
                End If
                ' Rimozione del record nella ComboBox
                comboCounters.Items.Remove(comboCounters.SelectedItem)
                ' Aggiornamento delle pagine
                UpdatePages(comboCounters.SelectedItem, "", "")
                ' Caricamento della lista dei contatori
                FillInCounterLists()
            End If
        End If

        ' Set the controls
        SetCPanelControls(CPANEL_NEW, False, False, True, False, False)
        CleanUpCounterPage()

    End Sub

    ' Routine associata alla pressione del bottone Export
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

        ' Writes a copy of the counters file into the chosen folder, replacing any counters.xml
        ' already there.
        Dim dlgReturn As DialogResult ' Return dal dialogo
        Dim sPath As String           ' Path scelto

        ' Mostra il dialogo per la sceglia del percorso di memorizzazione del file
        dlgReturn = FolderBrowserDialog1.ShowDialog()
        If dlgReturn <> DialogResult.OK Then
            Exit Sub
        End If

        ' Salva il file
        sPath = FolderBrowserDialog1.SelectedPath
        System.IO.File.Copy(CountersXml, sPath & "\counters.xml", True)
        ' Sets the copy's attributes to Normal, which clears any read-only or hidden flag it took
        ' from the source.
        System.IO.File.SetAttributes(sPath & "\counters.xml", IO.FileAttributes.Normal)
        MsgBox(myMsg.GetString(15) + vbNewLine + sPath, MsgBoxStyle.Information)

    End Sub

    ' Routine associata alla pressione del bottone Import
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click

        ' Takes counters.xml from the chosen folder and makes it the working counters file.
        Dim dlgReturn As DialogResult ' Return dal dialogo
        Dim sPath As String           ' Path scelto

        ' Mostra il dialogo per la sceglia del percorso di memorizzazione del file
        dlgReturn = FolderBrowserDialog1.ShowDialog()
        If dlgReturn <> DialogResult.OK Then
            Exit Sub
        End If

        ' Salva il file
        sPath = FolderBrowserDialog1.SelectedPath
        ' Only a file named counters.xml in the chosen folder is imported. FillInCounterLists
        ' reads it first, and it replaces the current list only when it could be read.
        If File.Exists(sPath & "\counters.xml") Then
            Dim sWorkingXml As String = CountersXml
            CountersXml = sPath & "\counters.xml"
            Try
                FillInCounterLists()
            Catch
                MsgBox(myMsg.GetString(24), MsgBoxStyle.Critical)
                CountersXml = sWorkingXml
                ' After a failed test load the lists are rebuilt from the working file, because
                ' the failed call may have cleared them part way through.
                FillInCounterLists()
                Exit Sub
            End Try
            CountersXml = sWorkingXml
            ' The imported file overwrites the working one, and setting its attributes to Normal
            ' keeps it writable for later saves.
            System.IO.File.Copy(sPath & "\counters.xml", CountersXml, True)
            System.IO.File.SetAttributes(CountersXml, IO.FileAttributes.Normal)
            MsgBox(myMsg.GetString(16), MsgBoxStyle.Information)

            ' Carica la lista dei contatori presenti
            FillInCounterLists()

            ' Clean-up interfaccia
            CleanUpCounterPage()
        Else
            ' The same message as for a missing counters file is shown when the chosen folder has
            ' no counters.xml.
            MsgBox(myMsg.GetString(17), MsgBoxStyle.Information)
        End If

    End Sub

#End Region

#End Region


End Class
End Namespace
