' Writes the current local time into SearchDate for SakuinIndex rows whose DisplayName matches the
' trimmed name, returning an empty string on success or the error number as text after an error
' dialog.
Imports System.Data.OleDb
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>索引インデックスの検索日時を更新</summary>
    ''' <param name="sSakuin">更新する索引インデックス名称</param>
    Public Function UpdateSakuinDate(ByVal sSakuin As String) As String
        Dim sErr As String = ""

        Try


            Using conn As New System.Data.OleDb.OleDbConnection
                ' OleDb binds ? placeholders by position, so parameters must be added in this
                ' order; their names are not used for matching.
                Dim sSQL As String = "UPDATE " &
                                     "SakuinIndex " &
                                     "SET " &
                                     "SearchDate" + "=? " &
                                     "WHERE " &
                                     "DisplayName" + "=?"

                conn.ConnectionString = mdlCommon2.CreateDBConnStr()
                conn.Open()

                Using comm As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                    comm.Parameters.AddWithValue("@SearchDate", Now.ToString("yyyy/MM/dd HH:mm:ss"))
                    ' If no row matches, the update changes nothing and still reports success.
                    comm.Parameters.AddWithValue("@DisplayName", Trim(sSakuin))
                    comm.ExecuteNonQuery()
                End Using

                conn.Close()
            End Using

        Catch ex As Exception
            sErr = Err.Number
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbNewLine &
                            Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Set in Finally so both the success and error paths return sErr.
            UpdateSakuinDate = sErr
        End Try

    End Function

End Class
