Partial Public Class OptionWindow
    Inherits System.Windows.Window

    '''<summary>
    '''TabCtrOption auto generated control.
    '''</summary>
    Friend WithEvents TabCtrOption As System.Windows.Controls.TabControl

    '''<summary>
    '''txtOptionDataDirHelp auto generated control.
    '''</summary>
    Friend WithEvents txtOptionDataDirHelp As System.Windows.Controls.TextBlock

    Friend WithEvents txtDir2019 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2019 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2019 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2018 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2018 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2018 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2017 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2017 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2017 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2016 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2016 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2016 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2015 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2015 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2015 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2014 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2014 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2014 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2013 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2013 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2013 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2012 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2012 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2012 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2011 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2011 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2011 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2010 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2010 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2010 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2009 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2009 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2009 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2008 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2008 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2008 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2007 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2007 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2007 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2006 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2006 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2006 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2005 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2005 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2005 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2004 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2004 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2004 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2003 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2003 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2003 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2002 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2002 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2002 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2001 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2001 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2001 As System.Windows.Controls.CheckBox
    Friend WithEvents txtDir2000 As System.Windows.Controls.TextBox
    Friend WithEvents btnDirEdit2000 As System.Windows.Controls.Button
    Friend WithEvents chkUpdate2000 As System.Windows.Controls.CheckBox

    Friend WithEvents gboxOptionWpApp As System.Windows.Controls.GroupBox
    Friend WithEvents rdoWord As System.Windows.Controls.RadioButton
    Friend WithEvents rdoIchitaro As System.Windows.Controls.RadioButton

    Friend WithEvents gboxOptionMakeTest As System.Windows.Controls.GroupBox
    Friend WithEvents rdoAuto As System.Windows.Controls.RadioButton
    Friend WithEvents rdoManual As System.Windows.Controls.RadioButton

    Friend WithEvents gboxOptionHistory As System.Windows.Controls.GroupBox
    Friend WithEvents chkHistory As System.Windows.Controls.CheckBox

    Friend WithEvents gboxPaper As System.Windows.Controls.GroupBox
    Friend WithEvents lboxPaperFormat As System.Windows.Controls.ListBox
    Friend WithEvents ContextMenuPaperFormat As System.Windows.Controls.ContextMenu
    Friend WithEvents ContextMenuPaperFormat_Delete As System.Windows.Controls.MenuItem
    Friend WithEvents btnAddTemplate As System.Windows.Controls.Button

    Friend WithEvents gboxOrder As System.Windows.Controls.GroupBox
    Friend WithEvents rdoKougo As System.Windows.Controls.RadioButton
    Friend WithEvents rdoBetubetu As System.Windows.Controls.RadioButton
    Friend WithEvents rdoMondaiOnly As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKaitouOnly As System.Windows.Controls.RadioButton
    Friend WithEvents imgKougo As System.Windows.Controls.Image
    Friend WithEvents imgBetubetu As System.Windows.Controls.Image
    Friend WithEvents imgMondaiOnly As System.Windows.Controls.Image
    Friend WithEvents imgKaitouOnly As System.Windows.Controls.Image
    Friend WithEvents rchJunjoSample As C1.WPF.RichTextBox.C1RichTextBox

    Friend WithEvents gboxOutputInfo As System.Windows.Controls.GroupBox
    Friend WithEvents chkOPutFileNo As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutNendo As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutNittei As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutMemo As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutJoken As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutBunrui As System.Windows.Controls.CheckBox
    Friend WithEvents chkOPutBikou As System.Windows.Controls.CheckBox

    Friend WithEvents gboxSearchNendo As System.Windows.Controls.GroupBox
    Friend WithEvents chk2019 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2018 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2017 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2016 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2015 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2014 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2013 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2012 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2011 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2010 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2009 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2008 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2007 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2006 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2005 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2004 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2003 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2002 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2001 As System.Windows.Controls.CheckBox
    Friend WithEvents chk2000 As System.Windows.Controls.CheckBox

    Friend WithEvents gboxShowDefault As System.Windows.Controls.GroupBox
    Friend WithEvents rdoPreDspON As System.Windows.Controls.RadioButton
    Friend WithEvents rdoPreDspOFF As System.Windows.Controls.RadioButton

    Friend WithEvents gboxUpdateCheck As System.Windows.Controls.GroupBox
    Friend WithEvents rdoUpdateAuto As System.Windows.Controls.RadioButton
    Friend WithEvents spnlUpdateAutoParts As System.Windows.Controls.StackPanel
    Friend WithEvents rdoUpdateDay As System.Windows.Controls.RadioButton
    Friend WithEvents rdoUpdateWeek As System.Windows.Controls.RadioButton
    Friend WithEvents rdoUpdateMonth As System.Windows.Controls.RadioButton
    Friend WithEvents rdoUpdateManual As System.Windows.Controls.RadioButton

    Friend WithEvents gboxUpdateTarget As System.Windows.Controls.GroupBox
    Friend WithEvents rdoTargetAll As System.Windows.Controls.RadioButton
    Friend WithEvents rdoTargetNotAll As System.Windows.Controls.RadioButton

    Friend WithEvents gboxUpdateContents As System.Windows.Controls.GroupBox
    Friend WithEvents rdoUpdateFileAll As System.Windows.Controls.RadioButton
    Friend WithEvents rdoUpdateFileParts As System.Windows.Controls.RadioButton
    Friend WithEvents spnlUpdateFileParts As System.Windows.Controls.StackPanel
    Friend WithEvents chkUpdateFileWord As System.Windows.Controls.CheckBox
    Friend WithEvents chkUpdateFileIchitaro As System.Windows.Controls.CheckBox
    Friend WithEvents chkUpdateFilePDF As System.Windows.Controls.CheckBox
    Friend WithEvents chkUpdateFileTXT As System.Windows.Controls.CheckBox
    Friend WithEvents chkUpdateFileTXT0 As System.Windows.Controls.CheckBox
    Friend WithEvents rdoUpdateFileManual As System.Windows.Controls.RadioButton

    Friend WithEvents gboxProxy As System.Windows.Controls.GroupBox
    Friend WithEvents chkUseProxy As System.Windows.Controls.CheckBox
    Friend WithEvents txtProxyURL As System.Windows.Controls.TextBox
    Friend WithEvents txtProxyPort As System.Windows.Controls.TextBox

    Friend WithEvents btnOK As System.Windows.Controls.Button
    Friend WithEvents btnCancel As System.Windows.Controls.Button
End Class
