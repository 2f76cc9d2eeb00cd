Namespace AcctPortSrv
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtSyncEvery As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents sync_combo As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ThreadTimer As System.Windows.Forms.Timer
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents lblSuperUser As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents combo_sync_reset As System.Windows.Forms.ComboBox
    Friend WithEvents btnSyncReset As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents chk_sync_onstart As System.Windows.Forms.CheckBox
    Friend WithEvents chk_logging As System.Windows.Forms.CheckBox
    Friend WithEvents chk_logtoscreen As System.Windows.Forms.CheckBox
End Class
End Namespace
