Imports System.Data.OleDb
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    Friend WithEvents MainWindow As MainWindow
    Friend WithEvents MenuFOpenPDF As System.Windows.Controls.MenuItem
    Friend WithEvents MenuFOpenWord As System.Windows.Controls.MenuItem
    Friend WithEvents MenuFOpenIchitaro As System.Windows.Controls.MenuItem
    Friend WithEvents MenuFOpenText As System.Windows.Controls.MenuItem
    Friend WithEvents MenuFOpenLib As System.Windows.Controls.MenuItem
    Friend WithEvents MenuExit As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEOpenSound As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEEditPDF As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEEditText As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEEditDoc As System.Windows.Controls.MenuItem
    Friend WithEvents MenuESearchArea As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEPreviewArea As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEMaxMin As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEResetColumnsResult As System.Windows.Controls.MenuItem
    Friend WithEvents MenuEResetColumnsWel As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTMakeTest As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTAddTest As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTInstData As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTHistoryInp As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTHistoryExp As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTResultExp As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTWebUpdate As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTRebuildDB As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTChmod As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTOption As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHAtFirst As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHTutorial As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHPDFManual As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHSupport As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHSystemInfo As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHUserRegist As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHSoftwareRegist As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHUserKey As System.Windows.Controls.MenuItem
    Friend WithEvents MenuHVersion As System.Windows.Controls.MenuItem
    Friend WithEvents sbarWindowBottom As System.Windows.Controls.TextBlock
    Friend WithEvents AreaSearchHeight As System.Windows.Controls.RowDefinition
    Friend WithEvents btnClearJoken2 As System.Windows.Controls.Button
    Friend WithEvents btnJKBack2 As System.Windows.Controls.Button
    Friend WithEvents TabCtrKensakuJoken As System.Windows.Controls.TabControl

    ''' <summary>索引インデックスの検索日時を更新</summary>
    ''' <param name="sSakuin">更新する索引インデックス名称</param>
    Public Function UpdateSakuinDate(ByVal sSakuin As String) As String
        ' "" means success; any other value is the error number, as text.
        Dim sErr As String = ""

        Try


            Using conn As New System.Data.OleDb.OleDbConnection
                Dim sSQL As String = "UPDATE " &
                                     "SakuinIndex " &
                                     "SET " &
                                     "SearchDate" + "=? " &
                                     "WHERE " &
                                     "DisplayName" + "=?"

                conn.ConnectionString = mdlCommon2.CreateDBConnStr()
                conn.Open()

                Using comm As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                    ' OleDb ignores parameter names and binds each ? by position, so these two
                    ' Adds must stay in the same order as the markers: SearchDate first, then
                    ' DisplayName.
                    comm.Parameters.AddWithValue("@SearchDate", Now.ToString("yyyy/MM/dd HH:mm:ss"))
                    ' Leading and trailing spaces are dropped, so the row matches even when the
                    ' caller passes a padded name.
                    comm.Parameters.AddWithValue("@DisplayName", Trim(sSakuin))
                    ' If no row has this DisplayName, nothing is updated and no error is raised,
                    ' so the function still returns "".
                    comm.ExecuteNonQuery()
                End Using

                conn.Close()
            End Using

        Catch ex As Exception
            ' The error number is turned into a string so callers can test for "" instead of zero.
            sErr = Err.Number
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbNewLine &
                            Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' This runs on both paths, so the caller always gets sErr, even after the error
            ' dialog.
            UpdateSakuinDate = sErr
        End Try

    End Function

End Class
