Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media   '  必要（FontSizeプロパティーのため）
Imports System.Windows.Threading   'タイマー使用のため

Partial Public Class a
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses on these fields. Assigning a new
    ''' control to a field moves those handlers from the old control to the new one, and setting it
    ''' to Nothing detaches them.
    ''' </summary>
    Friend WithEvents modeSakuin As System.Windows.Controls.TabItem
    Friend WithEvents btnJKSakuin As System.Windows.Controls.Button
    ''' <summary>
    ''' There is one button per syllable, declared in kana table order. Renaming a field breaks
    ''' every Handles clause that names it, so names and handlers must change together.
    ''' </summary>
    Friend WithEvents btnSakuinA As System.Windows.Controls.Button
    Friend WithEvents btnSakuinI As System.Windows.Controls.Button
    Friend WithEvents btnSakuinU As System.Windows.Controls.Button
    Friend WithEvents btnSakuinE As System.Windows.Controls.Button
    Friend WithEvents btnSakuinO As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRa As System.Windows.Controls.Button

End Class
