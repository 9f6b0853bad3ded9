using System;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;

namespace caclssdr
{
    class Program
    {
        static void Main(string[] args)
        {
            int exitCode = 0;
            try
            {
                using (Mutex mutex = new Mutex(true, "Global\\CACLSSDR"))
                {
                    if (DialogResult.Cancel != MessageBox.Show("問題データファイルのアクセス権を変更します。\n\n※この操作には時間がかかります。十分お時間のあるときに行ってください。\n\u3000この操作は問題・解答のワープロファイルが存在する問題で、「プレビュー」エリアの[問][解]ボタンが選択できない場合にのみ行ってください。", "確認", MessageBoxButtons.OKCancel,
                        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2))
                    {
                        DoChange(Environment.GetEnvironmentVariable("SystemDrive") + "\\LANRILOR");
                    }
                    mutex.ReleaseMutex();
                }
            }
            catch
            {
                exitCode = 1;
            }
            Environment.Exit(exitCode);
        }

        private static void DoChange(string dataDirPath)
        {
            try
            {
                Environment.CurrentDirectory = dataDirPath;

                ProcessStartInfo cacls = new ProcessStartInfo();
                cacls.FileName = "cacls.exe";
                cacls.Arguments = "* /T /E /G Users:C";
                cacls.WindowStyle = ProcessWindowStyle.Normal;

                using (Process pCacls = Process.Start(cacls))
                {
                    pCacls.WaitForExit();
                    pCacls.Close();
                }

                ProcessStartInfo attrib = new ProcessStartInfo();
                attrib.FileName = "attrib.exe";
                attrib.Arguments = "-R *.* /S /D";
                attrib.WindowStyle = ProcessWindowStyle.Normal;

                using (Process pAttrib = Process.Start(attrib))
                {
                    pAttrib.WaitForExit();
                    pAttrib.Close();
                }
            }
            catch
            {
            }
        }
    }
}
