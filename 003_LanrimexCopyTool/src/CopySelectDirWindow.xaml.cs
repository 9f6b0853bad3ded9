/*
 * Lets the user pick a fixed drive as the copy destination and turns it into a folder path stored
 * in App.sDstPath. The constructor reads the subject's data folders from the 32-bit registry view
 * through GetDataDir, fills the drive list with free-space labels and preselects the drive that
 * folder is on. The OK handler builds the destination folder from the chosen drive letter,
 * creating it when the user agrees, and only then clears IsCancel so the caller can tell a
 * confirmed choice from a cancel.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace LanrimexCopyTool
{
    /// <summary>
    /// CopySelectDirWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class CopySelectDirWindow : Window
    {
        /// <summary>
        /// Read by the caller after the window closes; it becomes false only after btnOK_Click has
        /// stored an existing destination path.
        /// </summary>
        public bool IsCancel { get; private set; }

        public CopySelectDirWindow()
        {
            InitializeComponent();

            // Starting true means closing through the title bar or Esc counts as a cancel.
            IsCancel = true;

            lblSrcDriveInfo.Content = "セットされたCD-ROMは「Lanrimex" + App.sNendo + " " + App.sKamoku + (2 == App.nCDVer ? " Ver2" : "") + "」です。";

            string sDir, sDirDef;

            string sDriveItem = "";

            // sDir is the current year's data folder and sDirDef the fallback, both upper-cased,
            // or empty when the key or value cannot be read.
            GetDataDir(out sDir, out sDirDef);

            cboDstDrive.Items.Clear();

            foreach(var drive in DriveInfo.GetDrives())
            {
                if(DriveType.Fixed == drive.DriveType)
                {
                    DriveInfo di = new DriveInfo(drive.Name.Substring(0, 1));
                    if(di.IsReady)
                    {
                        // Free space is divided twice by 1024 and floored to whole MB, e.g.
                        // 5,368,709,120 bytes shows as 約5,120MB.
                        cboDstDrive.Items.Add(drive.Name.ToUpper() + string.Format("　（約{0:#,0}MBの空き）", di.AvailableFreeSpace / 1024 / 1024));
                    }
                    else
                    {
                        cboDstDrive.Items.Add(drive.Name.ToUpper() + "　（空き容量不明）");
                    }

                    // Only the first matching drive is chosen. The current-year folder wins, and
                    // the fallback is used only when the current-year value is empty. The
                    // upper-cased drive letter is compared with the first character of the
                    // registry path, e.g. D:\LANRILOR\... selects the item starting with D:\.
                    if("" == sDriveItem)
                    {
                        if("" == sDir)
                        {
                            if("" != sDirDef && drive.Name.Substring(0, 1).ToUpper() == sDirDef.Substring(0, 1))
                            {
                                sDriveItem = cboDstDrive.Items[cboDstDrive.Items.Count - 1].ToString();
                            }
                        }
                        else
                        {
                            if(drive.Name.Substring(0, 1).ToUpper() == sDir.Substring(0, 1))
                            {
                                sDriveItem = cboDstDrive.Items[cboDstDrive.Items.Count - 1].ToString();
                            }
                        }
                    }
                }
            }
            if("" != sDriveItem)
            {
                // The item text is kept instead of an index and found again with IndexOf. With no
                // match nothing is selected, and OK then asks for a drive.
                cboDstDrive.SelectedIndex = cboDstDrive.Items.IndexOf(sDriveItem);
            }
        }

        // [Enter]/[OK] ボタン
        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            if(0 > cboDstDrive.SelectedIndex)
            {
                MessageBox.Show("コピー先のドライブを指定してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                cboDstDrive.Focus();
            }
            else
            {
                // Only the first character of the item, the drive letter, is used; e.g. drive D,
                // year 2019 and subject code E give D:\LANRILOR\Lanrimex2019\TestDoc_E.
                string sDir = cboDstDrive.SelectedItem.ToString().Substring(0, 1) + ":\\LANRILOR\\Lanrimex" + App.sNendo + "\\TestDoc_" + App.sKamokuCd;

                // After a successful CreateDirectory the loop checks Exists again, so App.sDstPath
                // is set only for a folder that is present. Declining or a failed create returns
                // with the window still open and IsCancel unchanged.
                while(true)
                {
                    if(Directory.Exists(sDir))
                    {
                        App.sDstPath = sDir;
                        break;
                    }
                    else
                    {
                        if(MessageBoxResult.Yes == MessageBox.Show(sDir + " は存在しません。作成しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
                        {
                            try
                            {
                                Directory.CreateDirectory(sDir);
                            }
                            catch
                            {
                                MessageBox.Show(sDir + " を作成できません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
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
                }

                IsCancel = false;
                Close();
            }
        }

        // [Esc]/[キャンセル] ボタン
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            IsCancel = true;
            Close();
        }

        private void Window_Closed(object sender, EventArgs e)
        {
        }

        private void GetDataDir(out string sDataDir, out string sDefaultDir)
        {
            sDefaultDir = "";
            sDataDir = "";

            // Any failure, including a missing key for which OpenSubKey returns null, is swallowed
            // and leaves both outputs empty.
            try
            {
                // The 32-bit registry view is opened explicitly, so a 64-bit process reads the
                // same keys.
                using(RegistryKey rkLocalMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    // The key name uses SearchYearEnd as two digits, e.g. 19 gives Lanrimex2019,
                    // followed by the subject's English name.
                    using(RegistryKey rkLANRILOR = rkLocalMachine.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.Default))
                    {
                        // Value names end in a two-digit year: SearchYearEnd for the fallback, and
                        // the year in sNendo minus 2000 for the current folder, e.g. 2019 gives
                        // DataDir19. Upper-casing lets the constructor compare drive letters
                        // directly.
                        sDefaultDir = rkLANRILOR.GetValue("DataDir" + App.SearchYearEnd.ToString("D2"), "").ToString().ToUpper();
                        sDataDir    = rkLANRILOR.GetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "").ToString().ToUpper();

                        rkLANRILOR.Close();
                    }

                    rkLocalMachine.Close();
                }
            }
            catch
            {
            }
        }
    }
}
