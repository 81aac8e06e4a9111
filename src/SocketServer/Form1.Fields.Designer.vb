Namespace SocketServer
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblSecs As System.Windows.Forms.Label
    Friend WithEvents boxEnergy As System.Windows.Forms.GroupBox
    Friend WithEvents lblCmdDetails As System.Windows.Forms.Label
    Friend WithEvents lblCmdSecondaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblCmdPrimaryAdr As System.Windows.Forms.Label
    Friend WithEvents btnInit As System.Windows.Forms.Button
    Friend WithEvents lblInit As System.Windows.Forms.Label
    Friend WithEvents boxMaintenance As System.Windows.Forms.GroupBox
    Friend WithEvents btnParConfig As System.Windows.Forms.Button
    Friend WithEvents boxParameterSet As System.Windows.Forms.GroupBox
    Friend WithEvents txtS1Adr As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents boxSearch As System.Windows.Forms.GroupBox
    Friend WithEvents btnStartSearch As System.Windows.Forms.Button
    Friend WithEvents btnStopSearch As System.Windows.Forms.Button
    Friend WithEvents lblSearchAlias As System.Windows.Forms.Label
    Friend WithEvents txtSearchAlias As System.Windows.Forms.TextBox
    Friend WithEvents lblSearchTesting As System.Windows.Forms.Label
    Friend WithEvents lblSearchInterfaceID As System.Windows.Forms.Label
    Friend WithEvents lblSearchAdr As System.Windows.Forms.Label
    Friend WithEvents lblSearchSecondaryAdr As System.Windows.Forms.Label
    Friend WithEvents btnAddFoundCounter As System.Windows.Forms.Button
    Friend WithEvents btnResetEnergy As System.Windows.Forms.Button
    Friend WithEvents chkResetActiveEnergy As System.Windows.Forms.CheckBox
    Friend WithEvents chkResetReactiveEnergy As System.Windows.Forms.CheckBox
    Friend WithEvents rbtnParAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnParPower As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnParEnergy As System.Windows.Forms.RadioButton
    Friend WithEvents lblDecSeparator As System.Windows.Forms.Label
    Friend WithEvents rbtnComma As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDot As System.Windows.Forms.RadioButton
    Friend WithEvents btnSetType As System.Windows.Forms.Button
    Friend WithEvents rbtnSetAnalyzer As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSetEmeter As System.Windows.Forms.RadioButton
    Friend WithEvents lblInterfaceType As System.Windows.Forms.Label
    Friend WithEvents boxSetInterfaceType As System.Windows.Forms.GroupBox
    Friend WithEvents chkTestMode As System.Windows.Forms.CheckBox
    Friend WithEvents lblTestReport As System.Windows.Forms.Label
    Friend WithEvents chkEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblErrorMsg As System.Windows.Forms.Label
    Friend WithEvents picEcs As System.Windows.Forms.PictureBox
    Friend WithEvents picJanitza As System.Windows.Forms.PictureBox
    Friend WithEvents picIskra As System.Windows.Forms.PictureBox
    Friend WithEvents picSiemens As System.Windows.Forms.PictureBox
End Class
End Namespace
