/*
 * Dialog that lets the user pick a fixed drive to receive the subject data of the disc found
 * earlier, using the year and subject fields in App. On OK it reads the current data folder from
 * the registry into App.sSrcPath, builds the destination folder on the chosen drive, refuses it if
 * it equals the source, offers to create it if missing, and stores it in App.sDstPath. IsCancel,
 * read after the window closes, is false only when a destination was accepted.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using Microsoft.Win32;

namespace LanrimexCopyTool
{
    public partial class MoveSelectDirWindow : System.Windows.Window
    {
        public bool IsCancel { get; private set; }

        public MoveSelectDirWindow()
        {
            InitializeComponent();

            this.IsCancel = true;

            this.lblSrcDriveInfo.Content = "選択されたデータは「Lanrimex" + App.sNendo + " " + App.sKamoku + "」です。";

            cboDstDrive.Items.Clear();

            DriveInfo[] drives = DriveInfo.GetDrives();

            foreach (DriveInfo drive in drives)
            {
                // Only fixed drives are listed. Each item begins with the drive root, whose first
                // letter btnOK_Click reads back.
                if (drive.DriveType == DriveType.Fixed)
                {
                    DriveInfo info = new DriveInfo(drive.Name.Substring(0, 1));
                    if (info.IsReady)
                    {
                        // Free space is shown in whole megabytes by integer division, so
                        // 52,428,800,000 bytes shows as 約50,000MB.
                        cboDstDrive.Items.Add(drive.Name.ToUpper() + string.Format("　（約{0:#,0}MBの空き）", info.AvailableFreeSpace / 1024 / 1024));
                    }
                    else
                    {
                        cboDstDrive.Items.Add(drive.Name.ToUpper() + "　（空き容量不明）");
                    }
                }
            }
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // With no drive chosen, IsCancel stays true and the dialog stays open.
            if (cboDstDrive.SelectedIndex < 0)
            {
                MessageBox.Show("移動先のドライブを指定してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                cboDstDrive.Focus();
                return;
            }
            else
            {
                try
                {
                    // RegistryView.Registry32 makes the read go to the 32-bit view of HKLM, which
                    // on 64-bit Windows is the WOW6432Node branch.
                    using (RegistryKey key1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                    {
                        // The key path is built from the fixed year 18 and the subject's English
                        // name, for example SOFTWARE\LANRILOR\Lanrimex2018\Biology.
                        using (RegistryKey key2 = key1.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.Default))
                        {
                            // The value name uses the disc year's last two digits, so sNendo
                            // "2009" reads DataDir09; a missing value gives an empty source path.
                            // Any exception here, including a null key when the subkey is absent
                            // or a non-numeric sNendo, ends in the registry warning.
                            App.sSrcPath = key2.GetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "").ToString();
                            key2.Close();
                        }
                        key1.Close();
                    }
                }
                catch
                {
                    MessageBox.Show("レジストリにアクセスできません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

                // Each item starts with a root such as "D:\", so the first character is the drive
                // letter.
                string sDstDrive = cboDstDrive.SelectedItem.ToString().Substring(0, 1);
                // This produces a path such as D:\LANRILOR\Lanrimex2009\TestDoc_B. Only the drive letter
                // changes with the user's choice.
                string sDstPath = Path.Combine(sDstDrive + Path.VolumeSeparatorChar + Path.DirectorySeparatorChar, "LANRILOR\\Lanrimex" + App.sNendo + "\\TestDoc_" + App.sKamokuCd);
                // The comparison ignores case, so a path that differs from the registry value only
                // in letter case is still refused.
                if (sDstPath.Equals(App.sSrcPath, StringComparison.OrdinalIgnoreCase))
                {
                    MessageBox.Show("移動元フォルダと同じフォルダには移動できません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                    cboDstDrive.Focus();
                    return;
                }
                // After each creation the loop checks again, so the path is stored only once
                // Directory.Exists confirms it. Declining creation returns with IsCancel still
                // true and the window open.
                while (true)
                {
                    if (Directory.Exists(sDstPath))
                    {
                        App.sDstPath = sDstPath;
                        break;
                    }
                    if (MessageBoxResult.Yes == MessageBox.Show(sDstPath + " は存在しません。作成しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
                    {
                        try
                        {
                            Directory.CreateDirectory(sDstPath);
                        }
                        catch
                        {
                            MessageBox.Show(sDstPath + " を作成できません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                            cboDstDrive.Focus();
                            return;
                        }
                    }
                    else
                    {
                        cboDstDrive.Focus();
                        return;
                    }
                }

                this.IsCancel = false;
                this.Close();
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.IsCancel = true;
            this.Close();
        }

        private void Window_Closed(object sender, EventArgs e)
        {
        }

    }
}
