Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbJoin As System.Windows.Forms.ToolBar
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents tbTrace As System.Windows.Forms.ToolBar
    Friend WithEvents tcClearTrace As System.Windows.Forms.ToolBarButton
    Friend WithEvents tcSaveTrace As System.Windows.Forms.ToolBarButton
    Friend WithEvents panStatus As System.Windows.Forms.Panel
    Friend WithEvents picStat As System.Windows.Forms.PictureBox
    Friend WithEvents lMsgStat As System.Windows.Forms.Label
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveMask As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbPositions As System.Windows.Forms.ToolBar
    Friend WithEvents cSaveMask As System.Windows.Forms.ToolBarButton
    Friend WithEvents cPlaySelected As System.Windows.Forms.ToolBarButton
    Friend WithEvents cPlayAll As System.Windows.Forms.ToolBarButton
    Friend WithEvents cOpenMask As System.Windows.Forms.ToolBarButton
    Friend WithEvents cPlayNotSelected As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuLoop As System.Windows.Forms.MenuItem
    Friend WithEvents cLoop As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuFullscreen As System.Windows.Forms.MenuItem
    Friend WithEvents tabSettings As System.Windows.Forms.TabPage
    Friend WithEvents chkFrameAccurate As System.Windows.Forms.CheckBox
    Friend WithEvents chkForceJoin As System.Windows.Forms.CheckBox
    Friend WithEvents lpanFineText As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkClearTrace As System.Windows.Forms.CheckBox
    Friend WithEvents chkDialogView As System.Windows.Forms.CheckBox
End Class
