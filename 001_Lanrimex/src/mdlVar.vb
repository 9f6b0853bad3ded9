Module mdlVar
    Public Const CURRENT_PROGRAM_YEAR As String = "2019"       ' この版の年
    ' データベースのパスワード。本当の値はコードにないので、mdlCommon2 と同じく仮の値
    Public Const CONST_DBPASSWORD As String = "YOUR_DB_PASSWORD"
End Module
