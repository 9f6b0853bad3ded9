' ==============================================
'  mdlKeygen：代わりのもの（stand-in）。すべてのシリアルNo.を拒否する
'  本来のキーの算出方法はコードになく、ここでも作らない。Generate はいつも "" を返す。
'  UsrRegistWindow.CheckKey が比べる入力キー（k1 & "-" & k2 & "-" & k3 & "-" & k4）は必ず "-" を含み、
'  IsUserRegistDone は空のキーを登録済みとしないので、どのキーもライセンスの確認を通らない。
'  設定・日付・テスト用の抜け道はない。
' ----------------------------------------------
Module mdlKeygen
    Public Function Generate(ByVal sSerial As String) As String
        Return ""
    End Function
End Module
