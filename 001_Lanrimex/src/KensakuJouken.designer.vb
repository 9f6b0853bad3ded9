Partial Public Class KensakuJouken
	Inherits System.Windows.Window
	
	Friend WithEvents modeKihon As System.Windows.Controls.TabItem
	Friend WithEvents chkJKNendo2019 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2018 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2017 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2016 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2015 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2014 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2013 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2012 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2011 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2010 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2009 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2008 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2007 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2006 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2005 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2004 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2003 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2002 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2001 As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKNendo2000 As System.Windows.Controls.CheckBox
	Friend WithEvents btnJKNendoAllOff As System.Windows.Controls.Button
	Friend WithEvents btnJKNendoExec As System.Windows.Controls.Button
	Friend WithEvents chkJKKousyuSiritu As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKKousyuCenter As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKKousyuKokuritu As System.Windows.Controls.CheckBox
	Friend WithEvents chkJKKousyuKouritu As System.Windows.Controls.CheckBox
	Friend WithEvents btnJKKousyuAllOff As System.Windows.Controls.Button
	Friend WithEvents btnJKKousyuExec As System.Windows.Controls.Button
	Friend WithEvents btnJKHensyuAri As System.Windows.Controls.Button
	Friend WithEvents btnJKHensyuNasi As System.Windows.Controls.Button
	Friend WithEvents btnJKKaitouAri As System.Windows.Controls.Button
	Friend WithEvents btnJKKaitouNasi As System.Windows.Controls.Button
	Friend WithEvents btnJKMemoAri As System.Windows.Controls.Button
	Friend WithEvents btnJKMemoNasi As System.Windows.Controls.Button
	Friend WithEvents modeOldKatei As System.Windows.Controls.TabItem
	Friend WithEvents rowSelectKamoku As System.Windows.Controls.RowDefinition
	Friend WithEvents gboxSelectKamoku As System.Windows.Controls.GroupBox
	Friend WithEvents grdSelectKamoku As System.Windows.Controls.Grid
	Friend WithEvents rdoKamoku_1 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_2 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_3 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_4 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_5 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_6 As System.Windows.Controls.RadioButton
	Friend WithEvents rdoKamoku_7 As System.Windows.Controls.RadioButton
	Friend WithEvents lblJKMondaiNaiyouTips As System.Windows.Controls.Label
	Friend WithEvents lblJKDaibunrui As System.Windows.Controls.Label
	Friend WithEvents lblJKCyubunrui As System.Windows.Controls.Label
	Friend WithEvents lblJKSyoubunrui As System.Windows.Controls.Label
	Friend WithEvents lboxJKDaibunrui As System.Windows.Controls.ListBox
	Friend WithEvents lboxJKCyubunrui As System.Windows.Controls.ListBox
End Class
	
