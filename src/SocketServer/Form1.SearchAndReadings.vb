' Manages the counter list kept in an XML file, scans bus primary addresses for counters on a
' worker thread, and reads a chosen counter once or on a timer, optionally appending the values to
' CSV storage. The counter panel works as a small state machine: nCPanelState, set through
' SetCPanelControls, decides whether btnNewCounter opens the form or commits it through
' UpdateCountersXml. The search thread and the Start/Stop handlers share nSearchAdr and
' bInSearchThread, with 255 as the stop signal, and the thread makes its control changes on the
' window's thread through Invoke. Reading state lives in nRPanelState, which SetRPanelControls
' switches between READY and RUNNING and which the Read button and the timer handler both test.
Imports System.Threading

Namespace SocketServer
    Partial Public Class Form1
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Two-step handler: the first click opens an empty form, and the second validates it and
        ''' writes the counter. Any state other than CPANEL_NEW is treated as the commit step.
        ''' </summary>
        Private Sub btnNewCounter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewCounter.Click

            If nCPanelState = CPANEL_NEW Then
                ' Enables the alias and secondary address fields plus the add and remove buttons.
                ' In CPANEL_ADD the remove button is labelled Cancel and the change button is
                ' disabled.
                SetCPanelControls(CPANEL_ADD, True, True, True, True, False)

                CleanUpCounterPage()
                ' Set after the clear above has emptied the field, so the user edits this value
                ' rather than starting from a blank field.
                txtS1Adr.Text = "00000000"
            Else                    'Insert new counter to the XML file
                ' An empty alias is refused before the file is touched, because the alias becomes
                ' the counter's ID attribute and the key for later removes and changes.
                If txtAliasName.Text = "" Then
                    MsgBox(myMsg.GetString(11), MsgBoxStyle.Critical)
                    Exit Sub
                End If

                If CheckSecAdrField(txtS1Adr.Text) = False Then
                    MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical)
                    Exit Sub
                End If

                ' UpdateCountersXml shows its own message on every failure path (duplicate alias,
                ' duplicate primary address, file error), so this caller only returns. The same
                ' text is passed as old and new alias, which is all an add uses.
                If UpdateCountersXml(XML_ADD, txtAliasName.Text, txtAliasName.Text, txtPrimaryAdr.Text, txtS1Adr.Text) = False Then Exit Sub

                MsgBox(myMsg.GetString(13), MsgBoxStyle.Information)

                CleanUpCounterPage()
                ' Back to the idle state, where only the add button, now labelled New, is enabled.
                SetCPanelControls(CPANEL_NEW, False, False, True, False, False)

                FillInCounterLists()
            End If
        End Sub

        ''' <summary>
        ''' The button text separates a fresh search from a resumed one. After a find the thread
        ''' renames the button to Continue, and the stop paths rename it back to Start.
        ''' </summary>
        Private Sub btnStartSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSearch.Click
            If btnStartSearch.Text = myMsg.btnStart Then        'A new search session
                btnStopSearch.Enabled = True
                ' A fresh search starts at address 0. The thread polls the address shown in
                ' lblSearchAdr, which the stop paths reset to "000" together with the Start text.
                nSearchAdr = 0
            Else                                    'A continued search session
                ' Resumes one past the address where the last counter answered. For example, a
                ' find at 12 leaves "012" in the label, so the next session polls "013".
                nSearchAdr += 1
                lblSearchAdr.Text = Format(nSearchAdr, "000")
            End If
            ' Start stays disabled while a thread runs, so this handler can't start a second
            ' thread. The thread re-enables it when it stops or finds a counter.
            btnStartSearch.Enabled = False
            txtSearchAlias.Enabled = False
            btnAddFoundCounter.Enabled = False

            ' In the background, so that closing the window ends a search under way
            tSearch = New Threading.Thread(AddressOf SearchingThread) With {.IsBackground = True}
            tSearch.Start()
        End Sub

        Private Sub btnStopSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopSearch.Click
            If bInSearchThread = True Then  'We cannot abort the search directly. In the next poll the thread checks
                nSearchAdr = 255            'the value of nSearchAdr and exits the thread if it is 255
            Else                                                    'No thread is running
                ' No thread is running, for example when a search has paused after a find or after
                ' a first Stop. This branch resets the tab to a fresh session at address 000.
                btnStartSearch.Text = myMsg.btnStart
                btnStartSearch.Enabled = True
                txtSearchAlias.Enabled = False
                btnAddFoundCounter.Enabled = False
                lblSearchAdr.Text = "000"
                lblSearchSecondaryAdr.Text = "*"
                txtSearchAlias.Text = ""
            End If
            ' Disabled in both branches. The thread turns it back on if it was stopped during a
            ' resumed search.
            btnStopSearch.Enabled = False
        End Sub

        ''' <summary>
        ''' Saves the counter found by the last search under the typed alias, using the address and
        ''' secondary address that the thread left in the labels.
        ''' </summary>
        Private Sub btnAddFoundCounter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFoundCounter.Click

            If txtSearchAlias.Text = "" Then
                MsgBox(myMsg.GetString(11), MsgBoxStyle.Critical)
                Exit Sub
            End If

            If UpdateCountersXml(XML_ADD, txtSearchAlias.Text, txtSearchAlias.Text, lblSearchAdr.Text, lblSearchSecondaryAdr.Text) = False Then Exit Sub

            FillInCounterLists()

            MsgBox(myMsg.GetString(27), MsgBoxStyle.Information)    'Counter added to counter_list.xml

            ' Clears the found counter so it can't be added twice. The address label is kept, so
            ' Continue resumes after it.
            lblSearchSecondaryAdr.Text = "*"
            txtSearchAlias.Text = ""
            txtSearchAlias.Enabled = False
            btnAddFoundCounter.Enabled = False
        End Sub

        ''' <summary>
        ''' Resets the counter form to the combo's placeholder text and empty fields. Callers set
        ''' the panel state separately.
        ''' </summary>
        Private Sub CleanUpCounterPage()

            comboCounters.Text = myMsg.sSelect
            txtAliasName.Text = ""
            txtPrimaryAdr.Text = ""
            txtS1Adr.Text = ""

        End Sub

        Private Sub comboCounters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboCounters.SelectedIndexChanged

            txtAliasName.Text = comboCounters.SelectedItem
            ' GetCounterRecord looks up the two addresses stored for the selected alias.
            GetCounterRecord(comboCounters.SelectedItem, txtPrimaryAdr.Text, txtS1Adr.Text)

            ' A record whose secondary address fails the check is not offered for change or
            ' removal; the form is cleared instead.
            If CheckSecAdrField(txtS1Adr.Text) = False Then
                MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical)
                CleanUpCounterPage()
            Else
                SetCPanelControls(CPANEL_NEW, False, False, True, True, True)
            End If
        End Sub

        ''' <summary>
        ''' Runs on a background thread and polls one address per loop pass. Every control update,
        ''' and every change that the window side makes to nSearchAdr, goes through Invoke. The
        ''' thread ends after a find, after a Stop, after address 250, or on an error.
        ''' </summary>
        Private Sub SearchingThread()
            Dim bAnswered As Boolean

            ' Tells the Stop handler that a thread is running, so Stop signals with 255 instead of
            ' resetting the tab.
            bInSearchThread = True
            Try
                ' Addresses 0 to 250 are polled; 251 ends the scan and 255 is the stop signal. For
                ' example, no answer at 250 increments the address to 251, and the loop exits.
                While nSearchAdr < 251
                    ' Only an address that answers SND_NKE is asked for data with REQ_UD2. The
                    ' address is read from the label, which the Invoke blocks keep equal to
                    ' nSearchAdr.
                    If myMBus.SND_NKE(lblSearchAdr.Text) = True Then
                        bAnswered = myMBus.REQ_UD2(lblSearchAdr.Text)
                        ' The controls belong to the window's thread, so they are set there
                        Invoke(New ConnectInvoker(Sub()
                                                      If bAnswered = True Then
                                                          lblSearchSecondaryAdr.Text = myMBus.GetSecondaryAddress
                                                          MsgBox(myMsg.GetString(26), MsgBoxStyle.Information)
                                                          txtSearchAlias.Enabled = True
                                                          btnAddFoundCounter.Enabled = True
                                                      Else
                                                          MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Information)
                                                      End If
                                                      ' A Stop clicked during the poll that found a
                                                      ' counter is dropped here. The found result is still
                                                      ' shown, and 255 doesn't stay in nSearchAdr.
                                                      If nSearchAdr = 255 Then nSearchAdr = 0

                                                      btnStartSearch.Enabled = True
                                                      btnStartSearch.Text = myMsg.btnContinue
                                                      bInSearchThread = False
                                                      btnStopSearch.Enabled = True
                                                  End Sub))
                        ' The thread ends after each find; Continue starts a new thread at the
                        ' next address.
                        Exit Sub
                    Else
                        ' On the window's thread a Stop click can't fall between the check of
                        ' nSearchAdr and its increment
                        Invoke(New ConnectInvoker(Sub()
                                                      ' A Stop arrived during this poll. In a fresh
                                                      ' session (the text is still Start) the tab resets
                                                      ' to 000. In a resumed session nSearchAdr is taken
                                                      ' back from the label and Stop stays enabled, so a
                                                      ' first Stop pauses at the current address and a
                                                      ' second Stop resets the tab through the Stop
                                                      ' handler's other branch.
                                                      If nSearchAdr = 255 Then
                                                          bInSearchThread = False
                                                          btnStartSearch.Enabled = True
                                                          If btnStartSearch.Text = myMsg.btnStart Then
                                                              nSearchAdr = 0
                                                              btnStopSearch.Enabled = False
                                                              lblSearchAdr.Text = "000"
                                                              lblSearchSecondaryAdr.Text = "*"
                                                              txtSearchAlias.Text = ""
                                                          Else
                                                              nSearchAdr = CInt(lblSearchAdr.Text)
                                                              btnStopSearch.Enabled = True
                                                          End If
                                                      Else
                                                          ' No answer and no stop, so the search moves to the
                                                          ' next address: for example, 41 becomes 42 and the
                                                          ' label shows "042".
                                                          nSearchAdr += 1
                                                          lblSearchAdr.Text = Format(nSearchAdr, "000")
                                                      End If
                                                  End Sub))
                        ' bInSearchThread is cleared only in the stop case above, so this exits
                        ' the thread right after a Stop.
                        If bInSearchThread = False Then Exit Sub
                    End If
                End While
            Catch ex As Exception
                ' Closing the window ends the search too, with nothing to show
                If Not IsDisposed Then MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
            ' Reached after address 250 gave no answer, or after an error in the loop, which is
            ' shown; start is re-enabled either way.
            bInSearchThread = False
            ' Stop keeps its enabled state and Start keeps its text. After a full scan with no
            ' find, it is the Stop handler's other branch that resets the tab.
            If Not IsDisposed Then Invoke(New ConnectInvoker(Sub() btnStartSearch.Enabled = True))
        End Sub

        ''' <summary>
        ''' nState is one of the CPANEL states; the Boolean arguments set the enabled state of
        ''' the alias field, the secondary address field and the three buttons, in that order.
        ''' </summary>
        Private Sub SetCPanelControls(ByVal nState As Integer, ByVal bAState As Boolean, _
                ByVal bIDState As Boolean, ByVal bAddState As Boolean, ByVal bRemoveState As Boolean, _
                ByVal bChangeState As Boolean)

            lblAliasName.Enabled = bAState
            lblSecondaryAdr.Enabled = bIDState
            txtAliasName.Enabled = bAState
            txtS1Adr.Enabled = bIDState
            btnNewCounter.Enabled = bAddState
            btnDeleteCounter.Enabled = bRemoveState
            btnChangeCounter.Enabled = bChangeState

            ' Stored for btnNewCounter_Click, which commits the form only when the state isn't
            ' CPANEL_NEW.
            nCPanelState = nState

            If nState = CPANEL_ADD Then                     'Adding state
                btnNewCounter.Text = myMsg.btnAdd
                btnDeleteCounter.Text = myMsg.btnCancel
                btnChangeCounter.Text = myMsg.btnChange
            ElseIf nState = CPANEL_CHANGE Then              'Changing state
                btnNewCounter.Text = myMsg.btnAdd           'Not effective
                btnDeleteCounter.Text = myMsg.btnCancel
                btnChangeCounter.Text = myMsg.btnConfirm
            Else
                btnNewCounter.Text = myMsg.btnNew
                btnDeleteCounter.Text = myMsg.btnRemove
                btnChangeCounter.Text = myMsg.btnChange
            End If

        End Sub

        ''' <summary>
        ''' Adds, removes or changes one counter element in the counters file, then saves the file.
        ''' It returns True only after a save. Every other outcome shows a message first, with
        ''' message 9 covering a failed file check and any exception.
        ''' </summary>
        Private Function UpdateCountersXml(ByVal nAction As Integer, ByVal sAlias As String, _
                ByVal sNewAlias As String, ByVal sPrimary As String, ByVal sSecondary As String) _
                As Boolean
            Dim xmldoc As New Xml.XmlDocument
            Dim xmlnode, xnode As Xml.XmlNode
            Dim xmlelem, xElement As Xml.XmlElement
            Dim xAttr As Xml.XmlNode
            Dim sPrefix As String

            Try
                If CheckCountersXml() = True Then
                    xmldoc.Load(CountersXml)
                    xmlnode = xmldoc.DocumentElement

                    ' A change is a remove of sAlias followed by an insert under sNewAlias, so
                    ' the changed counter moves to the end of the file.
                    If nAction = XML_REMOVE Or nAction = XML_CHANGE Then   'Remove the node with the alias name (remove or change)
                        ' Only the first counter whose ID equals sAlias is taken. If none matches,
                        ' RemoveChild receives Nothing and throws, which lands in the catch:
                        ' message 9 is shown and the file is not saved.
                        xnode = Nothing
                        For Each xChild As Xml.XmlNode In xmlnode.ChildNodes
                            If xChild.Name = "counter" AndAlso xChild.Attributes.GetNamedItem("ID") IsNot Nothing _
                                    AndAlso xChild.Attributes.GetNamedItem("ID").Value = sAlias Then
                                xnode = xChild
                                Exit For
                            End If
                        Next
                        xmlnode.RemoveChild(xnode)
                    End If

                    ' Only adds are checked for duplicates, so a change can rename to an alias
                    ' already in use. The alias test reads each child's first attribute rather
                    ' than reading ID by name.
                    If nAction = XML_ADD Then                      'Check if the alias name or the primary address is already present
                        For Each xnode In xmlnode.ChildNodes
                            If xnode.Attributes.Item(0).Value = sAlias Then
                                MsgBox(myMsg.GetString(12), MsgBoxStyle.Critical)
                                Return False
                            End If
                            ' VB's And evaluates both sides, so primary_adr is read even when
                            ' sPrimary is empty. An empty sPrimary still never counts as a
                            ' duplicate.
                            If sPrimary <> "" And xnode.Item("primary_adr").InnerText = sPrimary Then
                                MsgBox(myMsg.GetString(28), MsgBoxStyle.Critical)
                                Return False
                            End If
                        Next
                    End If

                    If nAction = XML_CHANGE Or nAction = XML_ADD Then   'insert the new node (after changing or insert operation)

                        ' The element is appended before it is filled. Nothing reaches the file
                        ' until the Save below, so a failure partway through leaves the file as it
                        ' was.
                        xmlelem = xmldoc.CreateElement("counter")                   '<counter>
                        xmlnode.AppendChild(xmlelem)

                        'Add the ID attribute to the element
                        sPrefix = xmlelem.GetNamespaceOfPrefix("ID")                '<counter ID="xxx">
                        xAttr = xmldoc.CreateNode(Xml.XmlNodeType.Attribute, "ID", sPrefix)
                        xAttr.Value = sNewAlias
                        xmlelem.Attributes.SetNamedItem(xAttr)

                        xElement = xmldoc.CreateElement("primary_adr")          '<primary_adr>xxx</primary_adr>
                        ' An add without a primary address stores "-", which btnReadOut_Click
                        ' refuses as unreadable. A change keeps an empty value empty.
                        If nAction = XML_ADD And sPrimary = "" Then
                            xElement.InnerXml = "-"
                        Else
                            xElement.InnerText = sPrimary
                        End If
                        xmlelem.AppendChild(xElement)

                        xElement = xmldoc.CreateElement("secondary_adr")        '<secondary_adr>xxx</secondary_adr>
                        ' InnerXml parses the text as markup; plain digits such as "00000000" are
                        ' stored as text.
                        xElement.InnerXml = sSecondary
                        xmlelem.AppendChild(xElement)
                    End If

                    xmldoc.Save(CountersXml)
                    Return True
                End If
            Catch
            End Try

            MsgBox(myMsg.GetString(9), MsgBoxStyle.Critical)
            Return False
        End Function

        Private Sub btnReadOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadOut.Click
            Dim i As Integer

            ' A missing or "-" primary address can't be polled, so the read stops here with
            ' message 7.
            If lblReadPrimaryAdr.Text = "" Or lblReadPrimaryAdr.Text = "-" Then
                MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical)
                Exit Sub
            End If

            If chkRepeat.Checked = False Then               'Single reading
                ' The panel is locked during the single blocking read and unlocked afterwards.
                SetRPanelControls(False)
                ReadOneShot()
                SetRPanelControls(True)
            Else                                            'Repeated reading
                If txtEvery.Text = "" Then
                    MsgBox(myMsg.GetString(20), MsgBoxStyle.Critical)
                    Exit Sub
                End If
                ' Every character must be numeric before CInt runs, so text such as "5s" or "-3"
                ' is refused with message 20 instead of raising an error.
                For i = 0 To txtEvery.Text.Length - 1
                    If Char.IsNumber(txtEvery.Text.Chars(i)) = False Then
                        MsgBox(myMsg.GetString(20), MsgBoxStyle.Critical)
                        Exit Sub
                    End If
                Next
                ' Intervals run from 1 to 3600 seconds. For example, "15" gives a timer interval
                ' of 15000 ms.
                If CInt(txtEvery.Text) = 0 Or CInt(txtEvery.Text) > 3600 Then
                    MsgBox(myMsg.GetString(20), MsgBoxStyle.Critical)
                    Exit Sub
                End If
                ' The same button starts and stops repetition; RPANEL_RUNNING means a repeat is
                ' running.
                If nRPanelState = RPANEL_READY Then
                    SetRPanelControls(False)
                    ' The first reading is taken at once. The timer supplies the rest, and
                    ' ReadingTimeout re-arms it after each reading.
                    ReadOneShot()
                    myReadingTimer.Interval = CInt(txtEvery.Text) * 1000
                    myReadingTimer.Enabled = True
                Else                                    'Turn off reading
                    ' ReadingTimeout re-arms the timer only while the state is RUNNING, and
                    ' SetRPanelControls(True) ends that state.
                    myReadingTimer.Enabled = False
                    SetRPanelControls(True)
                End If
            End If
        End Sub

        Private Sub chkRepeat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRepeat.CheckedChanged

            ' The interval field and its labels are usable only with repeat checked.
            ' SetRPanelControls(True) applies the same rule when it unlocks the panel.
            If chkRepeat.Checked = True Then
                lblEvery.Enabled = True
                lblSecs.Enabled = True
                txtEvery.Enabled = True
            Else
                lblEvery.Enabled = False
                lblSecs.Enabled = False
                txtEvery.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Sends the read-out dump to the status display one field at a time, splitting it into
        ''' lines at CR and each line at tabs.
        ''' </summary>
        Private Sub debugDumpReadString()

            Dim i, j As Integer
            Dim xArray(100) As String
            Dim yArray(100) As String
            Dim sHelp As String

            sHelp = myMBus.DumpVarDBlockArray

            ' Split replaces the preallocated arrays. With CR LF line endings, the LF stays at the
            ' start of the next line's first field.
            yArray = sHelp.Split(Chr(13))

            For i = 0 To yArray.Length - 1
                xArray = yArray.GetValue(i).Split(vbTab)

                For j = 0 To xArray.Length - 1
                    sHelp = xArray.GetValue(j)
                    UpdateStatus(sHelp)
                Next
            Next

        End Sub

        Private Sub listReadCounters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listReadCounters.SelectedIndexChanged

            ' Read Out is enabled only when the lookup succeeds; on failure its state is left
            ' unchanged. The two labels filled here are where the read handlers take the address
            ' from.
            If GetCounterRecord(listReadCounters.SelectedItem, lblReadPrimaryAdr.Text, _
                    lblReadSecondaryAdr.Text) = True Then
                btnReadOut.Enabled = True
            End If

        End Sub

        ''' <summary>
        ''' Timer handler: takes one reading, then re-arms the timer only while the panel is still
        ''' RUNNING, so a Stop between readings ends the cycle.
        ''' </summary>
        Private Sub ReadingTimeout(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            ReadOneShot()
            If nRPanelState = RPANEL_RUNNING Then myReadingTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Polls the counter with REQ_UD2, shows the header fields and one line per record, and
        ''' flashes the list. It can also append the values to CSV storage and, in test mode, keeps
        ''' the poll and error counts.
        ''' </summary>
        Private Sub ReadOneShot()
            Dim i, nRecordCount As Integer
            Dim sValue, sQuantity, sAddValue As String
            Dim nStatusValue As Integer
            Dim nSecsPast As Long

            ' Test mode counts every poll, whether it succeeds or not. Failures are counted by
            ' kind further down.
            If chkTestMode.Checked = True Then
                nTestPolls += 1
                UpdateTestReport()
            End If

            If myMBus.REQ_UD2(lblReadPrimaryAdr.Text) = True Then
                lblInterfaceType.Text = myMBus.CounterTypeName
                lblManufValue.Text = myMBus.GetManufacturer
                lblMediumValue.Text = myMBus.GetMedium
                lblVersionValue.Text = myMBus.GetVersion
                lblStatusValue.Text = myMBus.GetStatus

                nRecordCount = myMBus.RecordCount
                ' Zero records counts as a failed reading: the list keeps its old contents and the
                ' error label shows the read error.
                If nRecordCount > 0 Then
                    lstReadings.Items.Clear()

                    ' Aquamarine marks a fresh reading, and Refresh paints it before the records
                    ' are added.
                    lstReadings.BackColor = Color.Aquamarine
                    lstReadings.Refresh()

                    For i = 0 To nRecordCount - 1
                        sAddValue = myMBus.GetValue(i)              'Contains the value of the counter reading
                        ' The display text is the quantity and value joined together; the value
                        ' alone goes to the CSV line.
                        sQuantity = myMBus.GetQuantity(i) & sAddValue

                        If bStorageActive = True Then                   'Storage to csv file
                            If rbtnComma.Checked Then
                                sAddValue = sAddValue.Replace(".", ",")
                            Else
                                sAddValue = sAddValue.Replace(",", ".")
                            End If
                            ' sValue collects the values, each followed by ";", using the chosen
                            ' decimal separator. For example, "12.5" and "3" with comma selected
                            ' give "12,5;3;". It starts as Nothing, which VB concatenates as an
                            ' empty string.
                            sValue = sValue & sAddValue & ";"
                        End If

                        lstReadings.Items.Add(sQuantity)
                        lstReadings.SetSelected(lstReadings.Items.Count - 1, True)
                    Next

                    ' After the loop, sAddValue holds the last record's value, including the
                    ' separator change when storage is on. It is read as a set of status bits: for
                    ' example, 5 sets bits 1 and 4 and adds messages 33 and 34.
                    If CInt(sAddValue) <> 0 Then
                        nStatusValue = CInt(sAddValue)
                        If (nStatusValue And 1) Then lstReadings.Items.Add(myMsg.GetString(33))
                        If (nStatusValue And 2) Then lstReadings.Items.Add(myMsg.GetString(36))
                        If (nStatusValue And 4) Then lstReadings.Items.Add(myMsg.GetString(34))
                        If (nStatusValue And 8) Then lstReadings.Items.Add(myMsg.GetString(37))
                        If (nStatusValue And 16) Then lstReadings.Items.Add(myMsg.GetString(35))
                        If (nStatusValue And 32) Then lstReadings.Items.Add(myMsg.GetString(38))
                        lstReadings.SetSelected(lstReadings.Items.Count - 1, True)
                    End If

                    ' The list stays aquamarine for 200 ms, blocking the calling thread, and then
                    ' returns to light yellow.
                    Thread.Sleep(200)
                    lstReadings.BackColor = Color.FromArgb(255, 255, 128)
                    lstReadings.Refresh()

                    If bStorageActive = True Then
                        If bStorageWithTimer = True Then
                            ' Seconds from the stop time to now; a negative value means the stop
                            ' time is still ahead. For example, a stop at 12:00:00 with the time
                            ' now 11:59:30 gives -30, so this reading is stored. From 12:00:00 on,
                            ' storage is switched off and that reading is not stored.
                            nSecsPast = DateDiff(DateInterval.Second, pickerStopTime.Value, Now)
                            If nSecsPast < 0 Then
                                StoreCsv(sValue, listReadCounters.Text)
                            Else                'Time's up: disable storage and turn on the
                                bStorageActive = False                          'Start Storage Button
                                bStorageWithTimer = False
                                btnStart.Enabled = True
                                btnStop.Enabled = False
                                chkEnable.Enabled = True
                                lblStorageState.Text = myMsg.sStorageInactive
                            End If
                        Else
                            StoreCsv(sValue, listReadCounters.Text)
                        End If
                    End If
                    lblErrorMsg.Text = ""
                Else
                    lblErrorMsg.Text = myMBus.ReadErrorMessage
                End If
            Else
                If chkTestMode.Checked = True Then
                    ' In test mode, failed polls are sorted by error code into no answer, data
                    ' link and other, and the error label is not updated.
                    If CDbl(myMBus.ReadError) = MBusProtocol.ErrCodes.NO_ANSWER Then
                        nTestNoAnswer += 1
                    ElseIf CDbl(myMBus.ReadError) = MBusProtocol.ErrCodes.DATA_LINK Then
                        nTestDataLink += 1
                    Else
                        nTestOthers += 1
                    End If
                    UpdateTestReport()

                Else
                    lblErrorMsg.Text = myMBus.ReadErrorMessage
                End If
            End If
        End Sub

        ''' <summary>
        ''' True unlocks the tabs and sets READY with the button labelled Read. False sets RUNNING,
        ''' labels the button Stop and locks everything except that button, which must stay live so
        ''' it can stop a repeat.
        ''' </summary>
        Private Sub SetRPanelControls(ByVal bEnable As Boolean)

            If bEnable = True Then
                ' Read is enabled only when a counter is selected, and the interval field only
                ' when repeat is checked.
                If Not (IsNothing(listReadCounters.SelectedItem)) Then btnReadOut.Enabled = True
                listReadCounters.Enabled = True
                chkRepeat.Enabled = True
                lblRepeat.Enabled = True
                If chkRepeat.Checked = True Then
                    lblEvery.Enabled = True
                    lblSecs.Enabled = True
                    txtEvery.Enabled = True
                End If
                nRPanelState = RPANEL_READY
                btnReadOut.Text = myMsg.btnRead
                boxCounterSettings.Enabled = True
                boxManagement.Enabled = True
                ' The command boxes are unlocked only when lblCmdPrimaryAdr holds an address.
                If lblCmdPrimaryAdr.Text <> "" Then
                    boxEnergy.Enabled = True
                    boxParameterSet.Enabled = True
                    boxMaintenance.Enabled = True
                End If
                boxMBusCommand.Enabled = True
                boxSearch.Enabled = True
                comboCounters.Enabled = True
                listCmdCounters.Enabled = True
            Else
                listReadCounters.Enabled = False
                lblEvery.Enabled = False
                lblSecs.Enabled = False
                txtEvery.Enabled = False
                chkRepeat.Enabled = False
                lblRepeat.Enabled = False
                nRPanelState = RPANEL_RUNNING
                btnReadOut.Text = myMsg.btnStop
                boxCounterSettings.Enabled = False
                boxManagement.Enabled = False
                boxEnergy.Enabled = False
                boxParameterSet.Enabled = False
                boxMaintenance.Enabled = False
                boxMBusCommand.Enabled = False
                boxSearch.Enabled = False
                comboCounters.Enabled = False
                listCmdCounters.Enabled = False
            End If

            ' Repaints the tab control so the changed states show at once, even before a blocking
            ' read starts.
            TabControl1.Refresh()
        End Sub

    End Class
End Namespace
