Partial Class fMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents TaskGridTimer As System.Windows.Forms.Timer
    Friend WithEvents tCurrentEvent As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents DgVEventLog As DatagridviewBuffered
    Friend WithEvents Bar7 As DevComponents.DotNetBar.Bar
    Friend WithEvents LabelItem4 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents btnResetLastBackup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnServiceControl As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem6 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem11 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem12 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem13 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LabelItem5 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents lblServiceStatus As DevComponents.DotNetBar.LabelItem
    Friend WithEvents AufgabenErledigt As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnAufgabenDeleteSelection As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnAufgabenDeleteAll As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnGeneralOptions As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem14 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents BtnSupport As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem8 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnNewBackup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem15 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem16 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnDoneBackups As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnDatabase As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnOpenBackupFolder As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents JobListControl1 As JobListControl
    Friend WithEvents btnRestartImport As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnRestoreBackup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents BtnClearEvents As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents BtnSwitchState As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem17 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnRefresh As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents BG_Eventlog As System.ComponentModel.BackgroundWorker
    Friend WithEvents ButtonItem19 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents XenBackupServiceController1 As XENBackupServiceController
    Friend WithEvents ButtonItem20 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem22 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnLicenseModus As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnRestore As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem4 As DevComponents.DotNetBar.ButtonItem
End Class
