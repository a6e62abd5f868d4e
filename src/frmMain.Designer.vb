Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuDeptSortByFirstLast As System.Windows.Forms.MenuItem
    Friend WithEvents menuDeptSortByLastFirst As System.Windows.Forms.MenuItem
    Friend WithEvents menuDeptNew As System.Windows.Forms.MenuItem
    Friend WithEvents menuDeptNewPerson As System.Windows.Forms.MenuItem
    Friend WithEvents menuDeptRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatNewGroup As System.Windows.Forms.MenuItem
    Friend WithEvents cbFrom2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbTo2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbFrom3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbTo3 As System.Windows.Forms.CheckBox
    Friend WithEvents tabSearch As System.Windows.Forms.TabPage
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents lstSearch As System.Windows.Forms.ListView
    Friend WithEvents mnuExtras1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListLinks As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecentBirthdays1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecentAnniversaries1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain4 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuStop4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewFiles1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClear4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDateFinCalc As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportBIMData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImportBIMData As System.Windows.Forms.MenuItem
    Friend WithEvents tmrHour As System.Windows.Forms.Timer

End Class
