/*
 * Lets the user choose a subject and which data folders to copy from a version 2 disc, and reports
 * the disk space the chosen folders need. Subjects allowed by the App flags are enabled as radio
 * buttons. Picking one writes the subject code and names into App and calls GetKamokuInfo, which
 * asks GetDataSize for each folder type's byte count from LanrimexCopyTool2.ini beside the
 * executable. Those counts are cached in per-type fields and enable or disable each checkbox.
 * PutTotalDataSize sums the checked counts into App.lDataSize whenever the subject or a checkbox
 * changes, and OK copies the checkbox states into App flags and requires at least one.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Text;
using System.Windows;
using System.Runtime.InteropServices;
using System.Windows.Controls;

namespace LanrimexCopyTool
{
    /// <summary>
    /// CopySelectItemV2Window.xaml の相互作用ロジック
    /// </summary>
    public partial class CopySelectItemV2Window : Window
    {
        /// <summary>
        /// Read by the caller after closing. OK sets it false when at least one folder is chosen,
        /// and the constructor also sets it false when no subject is enabled at all.
        /// </summary>
        public bool IsCancel { get; private set; }

        /// <summary>
        /// Byte counts per folder type for the current subject. GetDataSize refreshes them and
        /// PutTotalDataSize sums them; each is zero when the INI gives no size.
        /// </summary>
        private long lSizeWord = 0;
        private long lSizeIchitaro = 0;
        private long lSizePDF = 0;
        private long lSizeTXT = 0;
        private long lSizeTXT0 = 0;
        private long lSizeTIF = 0;

        // INIファイルからセクション名、キー名を指定して文字列を取得する（セクション名を指定する）
        [DllImport("kernel32.dll")]
        private static extern int GetPrivateProfileString(string lpApplicationName,   // 取得したいキーのセクション名
                                                            string lpKeyName,           // 取得したいキーの名前
                                                            string lpDefault,           // デフォルトの文字列（キーを取得できない場合、ここで指定した文字列を lpReturnedString にコピーする）
                                                            StringBuilder lpReturnedstring,    // 取得したキーの文字列をコピーするバッファへのポインター
                                                            int nSize,                  // lpRetunedStringへコピーする最大文字数
                                                            string lpFileName);          // INIファイルのパス

        public CopySelectItemV2Window()
        {
            InitializeComponent();

            IsCancel = true;

            lblSrcDriveInfo.Content = "セットされたCD-ROMは「Lanrimex" + App.sNendo + " Ver2" + "」です。";

            // Only subjects whose App flag is set can be picked.
            rdoE.IsEnabled = App.bAdminEnglish;
            rdoJ.IsEnabled = App.bAdminJapanese;
            rdoM.IsEnabled = App.bAdminMathematics;
            rdoP.IsEnabled = App.bAdminPhysics;
            rdoC.IsEnabled = App.bAdminChemistry;
            rdoB.IsEnabled = App.bAdminBiology;
            rdoH.IsEnabled = App.bAdminHistory;
            rdoW.IsEnabled = App.bAdminWorldHistory;
            rdoG.IsEnabled = App.bAdminGeography;
            rdoV.IsEnabled = App.bAdminciVics;

            // The first enabled subject in the order E, J, M, P, C, B, H, W, G, V is preselected.
            // Setting IsChecked from code does not raise Click, so that subject's handler is
            // called directly to load its sizes.
            if(App.bAdminEnglish)
            {
                rdoE.IsChecked = true;
                rdoE_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminJapanese)
            {
                rdoJ.IsChecked = true;
                rdoJ_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminMathematics)
            {
                rdoM.IsChecked = true;
                rdoM_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminPhysics)
            {
                rdoP.IsChecked = true;
                rdoP_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminChemistry)
            {
                rdoC.IsChecked = true;
                rdoC_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminBiology)
            {
                rdoB.IsChecked = true;
                rdoB_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminHistory)
            {
                rdoH.IsChecked = true;
                rdoH_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminWorldHistory)
            {
                rdoW.IsChecked = true;
                rdoW_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminGeography)
            {
                rdoG.IsChecked = true;
                rdoG_Click(this, new RoutedEventArgs());
            }
            else if(App.bAdminciVics)
            {
                rdoV.IsChecked = true;
                rdoV_Click(this, new RoutedEventArgs());
            }
            else // 基本は有り得ない
            {
                // With no subject enabled the window closes at once and reports that it was not
                // cancelled.
                IsCancel = false;
                Close();
            }
        }

        // [Enter]/[OK] ボタン
        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // Checkbox states are copied to App flags for use after the window closes. A type that
            // GetKamokuInfo disabled was also unchecked, so its flag is false.
            App.bWord = chkWord.IsChecked.Value;
            App.bIchitaro = chkIchitaro.IsChecked.Value;
            App.bPDF = chkPDF.IsChecked.Value;
            App.bTXT = chkTXT.IsChecked.Value;
            App.bTXT0 = chkTXT0.IsChecked.Value;
            App.bTIF = chkTIF.IsChecked.Value;
            // These discs have no VOICE folder; a choice left from an earlier disc must not carry over.
            App.bVOICE = false;

            // At least one folder type must be chosen; otherwise a warning is shown and the window
            // stays open.
            if(!App.bWord && !App.bIchitaro && !App.bPDF && !App.bTXT && !App.bTXT0 && !App.bTIF)
            {
                MessageBox.Show("コピー元のフォルダが選択されていません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
            else
            {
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

        private void chkWord_Click(object sender, RoutedEventArgs e)
        {
            // Each checkbox change recomputes the required space from the cached sizes without
            // reading the INI again.
            PutTotalDataSize();
        }

        private void chkIchitaro_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        private void chkPDF_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        private void chkTXT_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        private void chkTXT0_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        private void chkTIF_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        private void rdoE_Click(object sender, RoutedEventArgs e)
        {
            // These three App values are shared with other code. The code forms the INI section
            // here and the TestDoc_ folder name in CopySelectDirWindow. The English name forms
            // that window's registry key, and the display name appears in its label.
            App.sKamokuCd     = "E";
            App.sKamoku       = "英語";
            App.sKamokuCdName = "English";

            GetKamokuInfo();
        }

        private void rdoJ_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "J";
            App.sKamoku       = "国語";
            App.sKamokuCdName = "Japanese";

            GetKamokuInfo();
        }

        private void rdoM_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "M";
            App.sKamoku       = "数学";
            App.sKamokuCdName = "Mathematics";

            GetKamokuInfo();
        }

        private void rdoP_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "P";
            App.sKamoku       = "物理";
            App.sKamokuCdName = "Physics";

            GetKamokuInfo();
        }

        private void rdoC_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "C";
            App.sKamoku       = "化学";
            App.sKamokuCdName = "Chemistry";

            GetKamokuInfo();
        }

        private void rdoB_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "B";
            App.sKamoku       = "生物";
            App.sKamokuCdName = "Biology";

            GetKamokuInfo();
        }

        private void rdoH_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "H";
            App.sKamoku       = "日本史";
            App.sKamokuCdName = "History";

            GetKamokuInfo();
        }

        private void rdoW_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "W";
            App.sKamoku       = "世界史";
            App.sKamokuCdName = "WorldHistory";

            GetKamokuInfo();
        }

        private void rdoG_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "G";
            App.sKamoku       = "地理";
            App.sKamokuCdName = "Geography";

            GetKamokuInfo();
        }

        private void rdoV_Click(object sender, RoutedEventArgs e)
        {
            App.sKamokuCd     = "V";
            App.sKamoku       = "公民";
            App.sKamokuCdName = "ciVics";

            GetKamokuInfo();
        }

        private void GetKamokuInfo()
        {
            // Reset first; PutTotalDataSize at the end stores the real total.
            App.lDataSize = 0;

            string sSizeMB = "";

            // コピー元Word
            bool bData = GetDataSize(chkWord.Content.ToString(), out sSizeMB);
            // The checkbox's Content text is also the INI key name, so it must match one of the
            // names GetDataSize switches on. A type without a positive size is disabled and
            // unchecked. A type with data is checked, so choosing a subject selects every
            // available type again.
            chkWord.IsEnabled = lblInfoWord.IsEnabled = lblSizeWord.IsEnabled = bData;
            chkWord.IsChecked = bData;
            lblSizeWord.Content = sSizeMB;

            // コピー元ichitaro
            bData = GetDataSize(chkIchitaro.Content.ToString(), out sSizeMB);
            chkIchitaro.IsEnabled = lblInfoIchitaro.IsEnabled = lblSizeIchitaro.IsEnabled = bData;
            chkIchitaro.IsChecked = bData;
            lblSizeIchitaro.Content = sSizeMB;

            // コピー元PDF
            bData = GetDataSize(chkPDF.Content.ToString(), out sSizeMB);
            chkPDF.IsEnabled = lblInfoPDF.IsEnabled = lblSizePDF.IsEnabled = bData;
            chkPDF.IsChecked = bData;
            lblSizePDF.Content = sSizeMB;

            // コピー元TXT
            bData = GetDataSize(chkTXT.Content.ToString(), out sSizeMB);
            chkTXT.IsEnabled = lblInfoTXT.IsEnabled = lblSizeTXT.IsEnabled = bData;
            chkTXT.IsChecked = bData;
            lblSizeTXT.Content = sSizeMB;

            // コピー元TXT_0
            bData = GetDataSize(chkTXT0.Content.ToString(), out sSizeMB);
            chkTXT0.IsEnabled = lblInfoTXT0.IsEnabled = lblSizeTXT0.IsEnabled = bData;
            chkTXT0.IsChecked = bData;
            lblSizeTXT0.Content = sSizeMB;

            // コピー元TIF
            bData = GetDataSize(chkTIF.Content.ToString(), out sSizeMB);
            chkTIF.IsEnabled = lblInfoTIF.IsEnabled = lblSizeTIF.IsEnabled = bData;
            chkTIF.IsChecked = bData;
            lblSizeTIF.Content = sSizeMB;

            // This runs after all six checkboxes and cached sizes are updated, so the total
            // matches the new subject.
            PutTotalDataSize();
        }

        private bool GetDataSize(string sDataType, out string sSizeMB)
        {
            bool bRtn = false;

            sSizeMB = "";

            // The section name is built from the two-digit year and the subject code, e.g. "2019"
            // with "E" gives "LANRIMEX19E_200".
            string sIniSect = "LANRIMEX" + (int.Parse(App.sNendo) - 2000).ToString("D2") + App.sKamokuCd + "_200";

            // The 256-character capacity is the most the INI read can copy.
            StringBuilder sb = new StringBuilder(256);
            long lSize = 0;

            var exePath = System.Reflection.Assembly.GetExecutingAssembly().Location;
            var exeFolder = Path.GetDirectoryName(exePath);
            // The INI is looked up in the folder of the running assembly, not in the current
            // directory.
            var iniFile = Path.Combine(exeFolder, "LanrimexCopyTool2.ini");

            // The return value is the number of characters copied. With the default "0", a missing
            // key still yields "0" and a size of zero, so the type is disabled. The else branch
            // runs when nothing is copied, and it clears the cached size.
            if(0 < GetPrivateProfileString(sIniSect, sDataType, "0", sb, sb.Capacity, iniFile))
            {
                // The value is a byte count. It is cached unconverted so the total can be summed
                // in bytes.
                lSize = long.Parse(sb.ToString());

                // A name outside these six leaves every cache unchanged.
                switch(sDataType)
                {
                    case "Word":
                        lSizeWord = lSize;
                        break;
                    case "Ichitaro":
                        lSizeIchitaro = lSize;
                        break;
                    case "PDF":
                        lSizePDF = lSize;
                        break;
                    case "TXT":
                        lSizeTXT = lSize;
                        break;
                    case "TXT0":
                        lSizeTXT0 = lSize;
                        break;
                    case "TIF":
                        lSizeTIF = lSize;
                        break;
                }

                // Sizes are shown in whole MB, and any positive size below 1 MB is raised to 1.
                // For example, 500,000 bytes floors to 0 and shows as 約1MB, while 3,500,000 bytes
                // shows as 約3MB. A type counts as available only when its size is positive.
                if(0 < lSize)
                {
                    lSize = lSize / 1024 / 1024;        // MB
                    if(1 > lSize)
                    {
                        lSize = 1;
                    }
                    sSizeMB = string.Format("（約{0:#,0}MB）", lSize);
                    bRtn = true;
                }
            }
            else
            {
                switch(sDataType)
                {
                    case "Word":
                        lSizeWord = 0;
                        break;
                    case "Ichitaro":
                        lSizeIchitaro = 0;
                        break;
                    case "PDF":
                        lSizePDF = 0;
                        break;
                    case "TXT":
                        lSizeTXT = 0;
                        break;
                    case "TXT0":
                        lSizeTXT0 = 0;
                        break;
                    case "TIF":
                        lSizeTIF = 0;
                        break;
                }
            }

            return bRtn;
        }

        private void PutTotalDataSize()
        {
            // Only checked types add their cached bytes, and App.lDataSize keeps the total in
            // bytes. The label floors the total to MB without the 1 MB minimum, so a 500,000-byte
            // total shows as 0MB.
            long lSize =    (chkWord.IsChecked.Value ? lSizeWord : 0) +
                            (chkIchitaro.IsChecked.Value ? lSizeIchitaro : 0) +
                            (chkPDF.IsChecked.Value ? lSizePDF : 0) +
                            (chkTXT.IsChecked.Value ? lSizeTXT : 0) +
                            (chkTXT0.IsChecked.Value ? lSizeTXT0 : 0) +
                            (chkTIF.IsChecked.Value ? lSizeTIF : 0);
            App.lDataSize = lSize;

            lblSizeInfo.Content = string.Format("コピー先のハードディスクには、約{0:#,0}MBの空き容量が必要です。", lSize / 1024 / 1024);
        }
    }
}
