Imports LinqToXaml

Partial Public Class a
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these fields. Assigning a new control moves those
    ''' handlers to it, and assigning Nothing detaches them, so replace a field only when that
    ''' rewiring is wanted.
    ''' </summary>
    Friend WithEvents btnSakuinRi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWn As System.Windows.Controls.Button
    ''' <summary>
    ''' Renaming any of these fields also requires renaming every Handles clause that names it, or
    ''' the build fails.
    ''' </summary>
    Friend WithEvents modeKaitou As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKKaitou As System.Windows.Controls.ListBox
    Friend WithEvents chkJKKaitouNot As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKKaitou As System.Windows.Controls.Button
    Friend WithEvents modeGakubu As System.Windows.Controls.TabItem
    Friend WithEvents cboJKKeitou As System.Windows.Controls.ComboBox
    Friend WithEvents cboJKBunya As System.Windows.Controls.ComboBox
    Friend WithEvents btnJKGakubu As System.Windows.Controls.Button
    Friend WithEvents modeNittei As System.Windows.Controls.TabItem
    Friend WithEvents btnJKJan As System.Windows.Controls.Button
    Friend WithEvents btnJKFeb As System.Windows.Controls.Button
    Friend WithEvents btnJKMar As System.Windows.Controls.Button
    Friend WithEvents btnJK_A As System.Windows.Controls.Button
    Friend WithEvents btnJK_B As System.Windows.Controls.Button
    Friend WithEvents btnJK_C As System.Windows.Controls.Button
    Friend WithEvents btnJKZenki As System.Windows.Controls.Button
    Friend WithEvents btnJKKouki As System.Windows.Controls.Button
    Friend WithEvents modePref As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKTiiki As System.Windows.Controls.ListBox
    Friend WithEvents cboJKchiiki As System.Windows.Controls.ComboBox
    Friend WithEvents cboJKTodoufuken As System.Windows.Controls.ComboBox
    Friend WithEvents btnJKTiiki As System.Windows.Controls.Button
    ''' <summary>
    ''' These identifiers contain non-ASCII characters, so the file must stay in an encoding that
    ''' preserves them. Any code that refers to them must spell them exactly the same way.
    ''' </summary>
    Friend WithEvents btnTiiki北海道 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki青森 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki秋田 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki岩手 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki宮城 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki福島 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki山形 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki茨城 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki栃木 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki群馬 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki埼玉 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki千葉 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki東京 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki神奈川 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki新潟 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki富山 As System.Windows.Controls.Button

End Class
