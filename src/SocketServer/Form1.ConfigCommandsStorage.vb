' Event handlers for the form's device configuration, command, generic frame and data storage
' controls. The send buttons read and check form inputs, call one myMBus method, and report its
' Boolean result with a myMsg string or with myMBus.ReadErrorMessage. Selecting a counter in
' listConfigCounters or listCmdCounters fills the address labels that the later buttons read, and
' most of those buttons refuse to send while the primary address label is empty or "-". The radio
' button CheckedChanged handlers keep only the inputs of the chosen option or frame type enabled.
' Storage is governed by the bStorageActive and bStorageWithTimer flags, which are set by
' btnStart_Click and StorageTimeout and cleared by btnStop_Click, while StoreCsv appends readings
' to one CSV file per alias.
Imports System.IO.Ports
Imports System.Threading.Timer
Imports LD


Namespace SocketServer
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exactly one option branch runs, chosen by which radio button is checked. Each branch
    ''' validates its inputs, builds the bus arguments from the form and calls one myMBus setter,
    ''' and the shared tail reports the result. The two address branches also rewrite the labels on
    ''' success and persist the change through UpdatePages and UpdateCountersXml, so the counter
    ''' list and saved data follow the device.
    ''' </summary>
    Private Sub btnSendCfgCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendCfgCmd.Click
        ' Send a config command  

        Dim bReturn As Boolean
        ' Four-byte buffer for a secondary address, filled from eight hex characters, two per
        ' byte.
        Dim secAdr(3) As Byte
        Dim i As Integer

        ' The wait cursor covers the blocking bus exchange and is reset before the result box
        ' appears.
        Cursor.Current = Cursors.WaitCursor
        If lblSetPrimaryAdr.Checked = True Then
            ' Write a new primary adress 
            ' check value
            For i = 0 To txtCfgPrimaryAdr.Text.Length - 1
                ' Every character must be a digit, which rules out signs, spaces and hex letters
                ' before the numeric range check below.
                If Char.IsNumber(txtCfgPrimaryAdr.Text.Chars(i)) = False Then
                    ' Not  valid character  
                    MsgBox(myMsg.GetString(4), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                    Exit Sub
                End If
            Next
            ' An empty box, or a number past a byte, is no address either
            If txtCfgPrimaryAdr.Text = "" Or Val(txtCfgPrimaryAdr.Text) > 255 Then
                ' Example: "300" passes the digit loop, but Val gives 300, which is above 255, so
                ' it is refused here rather than reaching CByte at the send.
                MsgBox(myMsg.GetString(4), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            End If
            ' check secondary address
            If CheckSecAdrField(lblCurSecondaryAdr.Text) = False Then
                ' The device is identified by its current secondary address together with
                ' sManufacturer, so that address must be well formed before the primary address
                ' can be changed.
                MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            Else
                ' Each pair of characters is parsed as one hex byte, so "12345678" gives 12, 34,
                ' 56 and 78 hex in that order. The Substring offsets rely on CheckSecAdrField
                ' having accepted the text.
                secAdr(0) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(0, 2)))
                secAdr(1) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(2, 2)))
                secAdr(2) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(4, 2)))
                secAdr(3) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(6, 2)))
            End If
            ' sManufacturer holds the value stored by btnStoreManufacturer_Click, so the
            ' manufacturer saved there is the one sent with this command.
            bReturn = myMBus.SetPrimaryAddress(secAdr, sManufacturer, CByte(txtCfgPrimaryAdr.Text))
            If bReturn = True Then
                ' a new address is set successfully
                ' update GUI element
                lblCurPrimaryAdr.Text = txtCfgPrimaryAdr.Text
                ' The primary address is padded to three digits, so "7" becomes "007", before the
                ' page and XML entries for the selected alias are rewritten.
                UpdatePages(listConfigCounters.Text, Format(CInt(lblCurPrimaryAdr.Text), "000"), lblCurSecondaryAdr.Text)
                UpdateCountersXml(XML_CHANGE, listConfigCounters.Text, listConfigCounters.Text, Format(CInt(lblCurPrimaryAdr.Text), "000"), lblCurSecondaryAdr.Text)


            End If

        ElseIf lblSetSecondaryAdr.Checked = True Then
            ' Set a new secondary address

            If (lblCurPrimaryAdr.Text = "" Or lblCurPrimaryAdr.Text = "-") Then
                ' No primary adr
                MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                ' The secondary address, baud rate, date and manufacturer commands all address the
                ' device by its current primary address; "-" marks that there is none, so these
                ' branches stop without a bus call.
                Exit Sub
            Else
                ' check new secondary address value
                If CheckSecAdrField(txtCfgS1Adr.Text) = False Then
                    ' Not correct format
                    MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                    Exit Sub
                Else
                    ' Uses the same two-characters-per-byte parse as above, here applied to the
                    ' new address typed by the user.
                    secAdr(0) = CByte(Val("&H" & txtCfgS1Adr.Text.Substring(0, 2)))
                    secAdr(1) = CByte(Val("&H" & txtCfgS1Adr.Text.Substring(2, 2)))
                    secAdr(2) = CByte(Val("&H" & txtCfgS1Adr.Text.Substring(4, 2)))
                    secAdr(3) = CByte(Val("&H" & txtCfgS1Adr.Text.Substring(6, 2)))
                End If
                ' The device is reached by its primary address and given the four new bytes as its
                ' secondary address.
                bReturn = myMBus.SetSecondaryAddress(CByte(lblCurPrimaryAdr.Text), secAdr)
                If bReturn = True Then
                    ' a new address is set successfully
                    ' update GUI element
                    lblCurSecondaryAdr.Text = txtCfgS1Adr.Text
                    ' Unlike the primary address branch, this branch passes the primary address as
                    ' shown, without three-digit padding.
                    UpdatePages(listConfigCounters.Text, lblCurPrimaryAdr.Text, lblCurSecondaryAdr.Text)
                    UpdateCountersXml(XML_CHANGE, listConfigCounters.Text, listConfigCounters.Text, lblCurPrimaryAdr.Text, lblCurSecondaryAdr.Text)

                End If
            End If

        ElseIf lblSetBaudRate.Checked = True Then
            ' Set a new Baud Rate
            If (lblCurPrimaryAdr.Text = "" Or lblCurPrimaryAdr.Text = "-") Then
                ' No primary adr
                MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            Else
                ' The baud rate text from the list is passed unchanged; on success, the COM baud
                ' rate combo is set to the same text.
                bReturn = myMBus.SetBaudRate(CByte(lblCurPrimaryAdr.Text), listCfgBaudRate.Text)
                If bReturn = True Then
                    ' a new baud rate is set successfully
                    ' update GUI element
                    comboCOMBaudRate.Text = listCfgBaudRate.Text
                    bReturn = myMBus.SetBaudRate(CByte(lblCurPrimaryAdr.Text), listCfgBaudRate.Text)
                End If
            End If

        ElseIf lblSetDateTime.Checked = True Then
            ' Set a new datetime 
            If (lblCurPrimaryAdr.Text = "" Or lblCurPrimaryAdr.Text = "-") Then
                ' No primary adr
                MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            Else
                ' CDate parses the picker's displayed text, so the value sent is what the picker
                ' shows in its current format.
                bReturn = myMBus.SetDateAndTime(CByte(lblCurPrimaryAdr.Text), CDate(pickerCfgDateTime.Text))
            End If

        ElseIf lblSetManufacturer.Checked = True Then
            ' Set Manufacturer
            If (lblCurPrimaryAdr.Text = "" Or lblCurPrimaryAdr.Text = "-") Then
                ' No primary adr
                MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            Else
                ' check  secondary address
                If CheckSecAdrField(lblCurSecondaryAdr.Text) = False Then
                    MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                    Exit Sub
                Else
                    secAdr(0) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(0, 2)))
                    secAdr(1) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(2, 2)))
                    secAdr(2) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(4, 2)))
                    secAdr(3) = CByte(Val("&H" & lblCurSecondaryAdr.Text.Substring(6, 2)))
                End If

                ' The text is sent as typed. Keeping it for later primary address changes is a
                ' separate step done through btnStoreManufacturer.
                bReturn = myMBus.SetManufacturer(CByte(lblCurPrimaryAdr.Text), secAdr, txtCfgManufacturer.Text)
            End If
        End If

        Cursor.Current = Cursors.Default
        If bReturn = True Then
            MsgBox(myMsg.GetString(8), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
        Else
            ' On failure, the message comes from myMBus.ReadErrorMessage, the text the bus object
            ' recorded for its failed call.
            MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End If
    End Sub


    ''' <summary>
    ''' Stores the manufacturer text in sManufacturer, persists it through SetSettings and reports
    ''' either outcome; no bus command is sent.
    ''' </summary>
    Private Sub btnStoreManufacturer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreManufacturer.Click
        sManufacturer = txtCfgManufacturer.Text
        If SetSettings() = True Then
            MsgBox(myMsg.GetString(18), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
        Else
            MsgBox(myMsg.GetString(19), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End If

    End Sub

    Private Sub comboCOMBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboCOMBaudRate.SelectedIndexChanged
        ' Both COM combo handlers push the selection straight into myMBus, so the next bus call
        ' uses the new port settings.
        myMBus.COMBaudRate = comboCOMBaudRate.Text

    End Sub

    Private Sub comboCOMPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboCOMPort.SelectedIndexChanged
        ' The port is passed as the list position rather than the item text, so the combo's item
        ' order decides which port is meant.
        myMBus.COMPort = comboCOMPort.SelectedIndex
    End Sub

    ''' <summary>
    ''' These five handlers each enable only the input that belongs to their option. Each acts only
    ''' when its button becomes checked, because unchecking the previous option raises the same
    ''' event.
    ''' </summary>
    Private Sub lblSetPrimaryAdr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSetPrimaryAdr.CheckedChanged

        If lblSetPrimaryAdr.Checked = True Then
            txtCfgPrimaryAdr.Enabled = True
            txtCfgS1Adr.Enabled = False
            listCfgBaudRate.Enabled = False
            pickerCfgDateTime.Enabled = False
            txtCfgManufacturer.Enabled = False
            btnStoreManufacturer.Enabled = False
        End If
    End Sub

    Private Sub lblSetSecondaryAdr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSetSecondaryAdr.CheckedChanged

        If lblSetSecondaryAdr.Checked = True Then
            txtCfgPrimaryAdr.Enabled = False
            txtCfgS1Adr.Enabled = True
            listCfgBaudRate.Enabled = False
            pickerCfgDateTime.Enabled = False
            txtCfgManufacturer.Enabled = False
            btnStoreManufacturer.Enabled = False
        End If
    End Sub

    Private Sub lblSetBaudRate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSetBaudRate.CheckedChanged

        If lblSetBaudRate.Checked = True Then
            txtCfgPrimaryAdr.Enabled = False
            txtCfgS1Adr.Enabled = False
            listCfgBaudRate.Enabled = True
            pickerCfgDateTime.Enabled = False
            txtCfgManufacturer.Enabled = False
            btnStoreManufacturer.Enabled = False
        End If
    End Sub

    Private Sub lblSetDateTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSetDateTime.CheckedChanged

        If lblSetDateTime.Checked = True Then
            txtCfgPrimaryAdr.Enabled = False
            txtCfgS1Adr.Enabled = False
            listCfgBaudRate.Enabled = False
            pickerCfgDateTime.Enabled = True
            txtCfgManufacturer.Enabled = False
            btnStoreManufacturer.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The manufacturer option is the only one that also enables the store button.
    ''' </summary>
    Private Sub lblSetManufacturer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSetManufacturer.CheckedChanged

        If lblSetManufacturer.Checked = True Then
            txtCfgPrimaryAdr.Enabled = False
            txtCfgS1Adr.Enabled = False
            listCfgBaudRate.Enabled = False
            pickerCfgDateTime.Enabled = False
            txtCfgManufacturer.Enabled = True
            btnStoreManufacturer.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Looks up the chosen counter with GetCounterRecord, copies the current address labels into
    ''' the edit boxes and, if the secondary address passes the hex check, unlocks the option
    ''' buttons and the send button.
    ''' </summary>
    Private Sub listConfigCounters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listConfigCounters.SelectedIndexChanged
        GetCounterRecord(CStr(listConfigCounters.SelectedItem), lblCurPrimaryAdr.Text, lblCurSecondaryAdr.Text)
        txtCfgPrimaryAdr.Text = lblCurPrimaryAdr.Text
        txtCfgS1Adr.Text = lblCurSecondaryAdr.Text
        ' If a record's secondary address is not hex, both edit boxes are cleared and the option
        ' and send controls stay as they were.
        If CheckHexField(txtCfgS1Adr.Text) = False Then
            ' Not correct format
            MsgBox(myMsg.GetString(3), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            txtCfgPrimaryAdr.Text = ""
            txtCfgS1Adr.Text = ""
            Exit Sub
        End If
        ' The baud rate list starts at the rate currently chosen for the COM port.
        listCfgBaudRate.Text = comboCOMBaudRate.Text
        ' Checking this option raises lblSetPrimaryAdr_CheckedChanged, which disables the other
        ' option inputs. If it was already checked, no event is raised, which is why the primary
        ' address box is enabled explicitly below.
        lblSetPrimaryAdr.Checked = True
        lblSetPrimaryAdr.Enabled = True
        lblSetSecondaryAdr.Enabled = True
        lblSetBaudRate.Enabled = True
        lblSetDateTime.Enabled = True
        lblSetManufacturer.Enabled = True
        txtCfgPrimaryAdr.Enabled = True
        btnSendCfgCmd.Enabled = True


    End Sub

    ''' <summary>
    ''' Works on the device selected in listCmdCounters, whose primary address label the command tab
    ''' buttons read.
    ''' </summary>
    Private Sub btnInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInit.Click
        ' Var declaration
  
        Dim bReturn As Boolean

        ' Every command tab button except the generic frame and interface type buttons needs the
        ' primary address filled by listCmdCounters_SelectedIndexChanged.
        If (lblCmdPrimaryAdr.Text = "" Or lblCmdPrimaryAdr.Text = "-") Then
            ' No primary adr
            MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' Ask for confirmation
        If MsgBox(myMsg.GetString(21), MsgBoxStyle.Question + MsgBoxStyle.OKCancel) = MsgBoxResult.OK Then
            ' Send SND_NKE message
            bReturn = myMBus.SND_NKE(CByte(lblCmdPrimaryAdr.Text))
            If bReturn = True Then
                MsgBox(myMsg.GetString(1), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
            Else
                MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End If
        End If

    End Sub

    ''' <summary>
    ''' baPayload has six bytes, sent unchanged as the parameter subset.
    ''' </summary>
    Private Sub btnParConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnParConfig.Click
        Dim bReturn As Boolean
        Dim baPayload(5) As Byte


        If (lblCmdPrimaryAdr.Text = "" Or lblCmdPrimaryAdr.Text = "-") Then
            ' No primary adr
            MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' Ask for confirmation
        If MsgBox(myMsg.GetString(31), MsgBoxStyle.Information + MsgBoxStyle.OKCancel) = MsgBoxResult.OK Then
            ' send Parameter Config command (class 10010011)
            TabControl1.Refresh()
            ' Cursor change
            Cursor.Current = Cursors.WaitCursor
            ' Build Parameter Config field
            
            If rbtnParAll.Checked = True Then
                ' Global device reset 
                bReturn = myMBus.SetParameterAny(CByte(lblCmdPrimaryAdr.Text))
            Else
                ' Power and Energy each fill all six bytes. If neither is checked, the array keeps
                ' its initial six zero bytes and those are sent.
                If rbtnParPower.Checked = True Then
                    baPayload(0) = &H2
                    baPayload(1) = &H0
                    baPayload(2) = &H0
                    baPayload(3) = &HFF
                    baPayload(4) = &HFF
                    baPayload(5) = &HFF
                ElseIf rbtnParEnergy.Checked = True Then
                    baPayload(0) = &H46
                    baPayload(1) = &HFF
                    baPayload(2) = &HFF
                    baPayload(3) = &HFF
                    baPayload(4) = &H80
                    baPayload(5) = &H0
                End If
                ' The subset goes to the command tab's primary address, whereas SetParameterAny in
                ' the other branch takes no payload.
                bReturn = myMBus.SetParameterSubset(CByte(lblCmdPrimaryAdr.Text), baPayload)
            End If

            ' Cursor restore
            Cursor.Current = Cursors.Default
            ' Process feedback
            If bReturn = True Then
                MsgBox(myMsg.GetString(30), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
            Else
                MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End If

        End If
    End Sub

    Private Sub btnResetEnergy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetEnergy.Click
        Dim bReturn As Boolean
        ' Four-byte data field; baPayload(3) starts at zero and collects the selected energy types
        ' as bits.
        Dim baPayload(3) As Byte

        If (lblCmdPrimaryAdr.Text = "" Or lblCmdPrimaryAdr.Text = "-") Then
            ' No primary adr
            MsgBox(myMsg.GetString(7), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' At least one type is required, so baPayload(3) is never sent as zero.
        If chkResetActiveEnergy.Checked = False And chkResetReactiveEnergy.Checked = False Then
            ' No option selected
            MsgBox(myMsg.GetString(29), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' Ask for confirmation
        If MsgBox(myMsg.GetString(22), MsgBoxStyle.Information + MsgBoxStyle.OKCancel) = MsgBoxResult.OK Then
            ' Refresh repaints the tab so the closed confirmation box is cleared from the screen
            ' before the send.
            TabControl1.Refresh()
            ' Cursor change
            Cursor.Current = Cursors.WaitCursor
            ' Build reset energy field
            baPayload(0) = &H1
            baPayload(1) = &HFF
            baPayload(2) = &H13
            ' if necessary set bit 0 to 1 for Active energy 
            If chkResetActiveEnergy.Checked = True Then
                baPayload(3) = &H1
            End If
            ' if necessary set bit 4 to  1 for Reactive energy 
            If chkResetReactiveEnergy.Checked = True Then
                ' Example: with both boxes checked, 1 Or 10 hex gives 11 hex; reactive alone gives
                ' 10 hex, and active alone gives 01.
                baPayload(3) = baPayload(3) Or &H10
            End If
            ' SND_UD sends the four bytes to the selected primary address; the result is reported
            ' before the cursor is restored.
            bReturn = myMBus.SND_UD(CByte(lblCmdPrimaryAdr.Text), &H51, baPayload)
            If bReturn = True Then
                MsgBox(myMsg.GetString(30), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
            Else
                MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End If
            ' Cursor restore
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Builds and sends a raw frame from the hex boxes: short frames use C and A, control frames
    ''' add CI, and long frames also add the space-separated data bytes. Validation stops at the
    ''' first bad field and shows that field's own message.
    ''' </summary>
    Private Sub btnSendGenericCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendGenericCmd.Click
        Dim bReturn As Boolean
        Dim myDataField() As Byte
        Dim myDataChar() As String = Nothing
        Dim i As Integer


        'Check T0 and T1 fields
        If rbtnLong.Checked = True Or rbtnControl.Checked = True Then
            If rbtnLong.Checked = True Then
                ' check data field
                If txtDataField.Text = "" Then
                    MsgBox(myMsg.GetString(2), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                    Exit Sub
                End If
            End If
            'CI Field 
            If CheckHexField(txtCIField.Text) = False Then
                MsgBox(myMsg.GetString(5), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                Exit Sub
            End If
        End If
        'A Field
        If CheckHexField(txtAField.Text) = False Then
            MsgBox(myMsg.GetString(4), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' C Field
        If CheckHexField(txtCField.Text) = False Then
            MsgBox(myMsg.GetString(6), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            Exit Sub
        End If
        ' Each field is parsed as hex through Val("&H" & text), so "7B" gives 123.
        If rbtnShort.Checked = True Then
            ' Send Generic M-Bus command short frame
            bReturn = myMBus.SendGenericFrame(CByte(Val("&H" & txtCField.Text)), CByte(Val("&H" & txtAField.Text)))
        ElseIf rbtnControl.Checked = True Then
            ' Send Generic M-Bus command (Control frame)
            bReturn = myMBus.SendGenericFrame(CByte(Val("&H" & txtCField.Text)), CByte(Val("&H" & txtAField.Text)), CByte(Val("&H" & txtCIField.Text)))
        Else
            ' Send Generic M-Bus command data field 
            myDataChar = txtDataField.Text.Split(CChar(" "))
            ' The array gets one element per token; a double space yields an empty token, which
            ' Val("&H") turns into 0. Any other token is one byte of one or two hex digits.
            ReDim myDataField(myDataChar.Length - 1)
            For i = 0 To myDataChar.Length - 1
                ' Example: "68 A 0F" yields the three bytes 68, 0A and 0F hex, while "123" is
                ' refused for its length and "G1" for not being hex.
                If myDataChar(i).Length > 2 Or (myDataChar(i) <> "" And CheckHexField(myDataChar(i)) = False) Then
                    MsgBox(myMsg.GetString(23), MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
                    Exit Sub
                End If
                myDataField(i) = CByte(Val("&H" & myDataChar.GetValue(i)))
            Next
            bReturn = myMBus.SendGenericFrame(CByte(Val("&H" & txtCField.Text)), CByte(Val("&H" & txtAField.Text)), CByte(Val("&H" & txtCIField.Text)), myDataField)
        End If
        ' Processing Feedback
        If bReturn = True Then
            MsgBox(myMsg.GetString(1), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
        Else
            MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End If
    End Sub

    ''' <summary>
    ''' rbtnSetAnalyzer.Checked is passed as the Boolean argument, so any other radio button in the
    ''' group selected means False.
    ''' </summary>
    Private Sub btnSetType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetType.Click
        Dim bReturn As Boolean

        If MsgBox(myMsg.GetString(32), MsgBoxStyle.Information + MsgBoxStyle.OKCancel) = MsgBoxResult.OK Then
            TabControl1.Refresh()
            ' Cursor change
            Cursor.Current = Cursors.WaitCursor
            ' Send Set type
            bReturn = myMBus.SetInterfaceType(rbtnSetAnalyzer.Checked)
            ' Process feedback
            If bReturn = True Then
                MsgBox(myMsg.GetString(30), MsgBoxStyle.Information + MsgBoxStyle.OKOnly)
            Else
                MsgBox(myMBus.ReadErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
            End If
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' The counters are zeroed only when test mode is switched on; switching it off keeps the last
    ''' totals shown.
    ''' </summary>
    Private Sub chkTestMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTestMode.CheckedChanged
        ' start polling devices
        If chkTestMode.Checked = True Then

            ' reset counters
            nTestPolls = 0
            nTestNoAnswer = 0
            nTestDataLink = 0
            nTestOthers = 0
            UpdateTestReport()
        End If

    End Sub

    ''' <summary>
    ''' The command tab boxes are enabled only when GetCounterRecord returns True; a failed lookup
    ''' leaves them as they were.
    ''' </summary>
    Private Sub listCmdCounters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listCmdCounters.SelectedIndexChanged
        Dim bReturn As Boolean
        ' Select a counter for command
        bReturn = GetCounterRecord(CStr(listCmdCounters.SelectedItem), lblCmdPrimaryAdr.Text, lblCmdSecondaryAdr.Text)
        If bReturn = True Then
            ' a new device selected
            boxEnergy.Enabled = True
            boxMaintenance.Enabled = True
            boxParameterSet.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The three frame type handlers keep the field boxes in step with what btnSendGenericCmd
    ''' reads: short uses C and A, control adds CI, and long adds the data field.
    ''' </summary>
    Private Sub rbtnControl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnControl.CheckedChanged
        ' Set frame type to control frame 
        If rbtnControl.Checked = True Then
            txtCField.Enabled = True
            txtAField.Enabled = True
            txtCIField.Enabled = True
            txtDataField.Enabled = False
            lblCField.Enabled = True
            lblAField.Enabled = True
            lblCIField.Enabled = True
            lblDataField.Enabled = False
        End If
    End Sub

    Private Sub rbtnLong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnLong.CheckedChanged
        ' Set frame type to long frame 
        If rbtnLong.Checked = True Then
            txtCField.Enabled = True
            txtAField.Enabled = True
            txtCIField.Enabled = True
            txtDataField.Enabled = True
            lblCField.Enabled = True
            lblAField.Enabled = True
            lblCIField.Enabled = True
            lblDataField.Enabled = True
        End If
    End Sub

    Private Sub rbtnShort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnShort.CheckedChanged
        ' Set frame type to short frame 
        If rbtnShort.Checked = True Then
            txtCField.Enabled = True
            txtAField.Enabled = True
            txtCIField.Enabled = False
            txtDataField.Enabled = False
            lblCField.Enabled = True
            lblAField.Enabled = True
            lblCIField.Enabled = False
            lblDataField.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The pickers can be edited only while timed storage is chosen; btnStart locks chkEnable, so
    ''' they keep their values while storage runs.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged

        If chkEnable.Checked = True Then
            ' enable start and stop time
            pickerStartTime.Enabled = True
            pickerStopTime.Enabled = True
        Else
            ' disable start and stop time
            pickerStartTime.Enabled = False
            pickerStopTime.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Without chkEnable storage is active at once; with it the storage timer waits for the start
    ''' time, and ReadOneShot ends storage at the stop time.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If chkEnable.Checked = True Then
            bStorageWithTimer = True
            ' The timer is enabled before the direct call so that StorageTimeout can turn it off
            ' again when the start time has already passed.
            myStorageTimer.Enabled = True
            ' A start time already past makes storage active now, not at the next tick
            StorageTimeout(Nothing, Nothing)
        Else
            bStorageActive = True
        End If
        ' Start, Stop and chkEnable are toggled so the storage mode cannot change until
        ' btnStop_Click restores them.
        btnStart.Enabled = False
        btnStop.Enabled = True
        chkEnable.Enabled = False
        lblStorageState.Text = myMsg.sStorageActive
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' Clearing the timer and both flags stops storage in either mode, whether it is still
        ' waiting for the start time or already active.
        myStorageTimer.Enabled = False
        bStorageActive = False
        bStorageWithTimer = False
        btnStart.Enabled = True
        btnStop.Enabled = False
        chkEnable.Enabled = True
        lblStorageState.Text = myMsg.sStorageInactive
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread every minute while storage waits for its start time.
    ''' </summary>
    Private Sub StorageTimeout(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' DateDiff counts seconds from the start time to now, so 0 or more means the start time
        ' has come; a start of 10:00:00 and a current time of 10:00:30 give 30. The timer is then
        ' disabled, so activation happens once per start.
        If DateDiff(DateInterval.Second, pickerStartTime.Value, Now) >= 0 Then
            myStorageTimer.Enabled = False
            bStorageActive = True
        End If
    End Sub

    ''' <summary>
    ''' Appends the date, the time and the values of one reading to the counter's CSV file in the
    ''' data folder; a new file first gets the header of the reading's profile.
    ''' </summary>
    Private Sub StoreCsv(ByVal sValues As String, ByVal sAlias As String)
        ' Writes one file per alias in the PathXml folder, so alias "Meter1" writes Meter1.csv.
        Dim sFile As String = PathXml & "\" & sAlias & ".csv"

        ' The header is chosen by myMBus.CounterType when the file is created; later rows are
        ' appended without checking it again.
        If Not IO.File.Exists(sFile) Then
            IO.File.AppendAllText(sFile, sStorageHeaders(myMBus.CounterType) & vbCrLf)
        End If
        ' Each row is date;time;values separated by semicolons, so values "12.5;3" become
        ' "<date>;<time>;12.5;3", with the date and time in the current culture's short date and
        ' long time formats.
        IO.File.AppendAllText(sFile, Now.ToShortDateString() & ";" & Now.ToLongTimeString() & ";" & sValues & vbCrLf)
    End Sub

End Class
End Namespace
