/*
 * A dialog that lets the user choose which data categories on the inserted CD to copy, showing
 * each category's size and the total free disk space needed. The constructor calls GetDataSize
 * once per category; that call stores the byte count in a field and returns whether the category
 * has any data, which then enables and pre-checks its checkbox. Every checkbox click recomputes
 * the total through PutTotalDataSize, which also publishes it to App.lDataSize. OK copies the
 * checkbox states into the App flags and clears IsCancel, so the caller should read IsCancel only
 * after the window has closed.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using System.Windows;

namespace LanrimexCopyTool
{
    /// <summary>
    /// CopySelectItemWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class CopySelectItemWindow : Window
    {
        /// <summary>
        /// Win32 INI reader: it returns the number of characters copied into the buffer and copies
        /// lpDefault when the key is missing.
        /// </summary>
        [DllImport("kernel32.dll")]
        private static extern int GetPrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string lpDefault,
        StringBuilder lpReturnedstring,
        int nSize,
        string lpFileName);

        /// <summary>
        /// Byte counts per category, filled by GetDataSize and summed by PutTotalDataSize for the
        /// checked boxes only.
        /// </summary>
        private Int64 lSizeWord;
        private Int64 lSizeIchitaro;
        private Int64 lSizePDF;
        private Int64 lSizeTXT;
        private Int64 lSizeTXT0;
        private Int64 lSizeTIF;
        private Int64 lSizeVOICE;

        /// <summary>
        /// Starts true, so closing the window any way other than a valid OK counts as a cancel.
        /// </summary>
        public bool IsCancel { get; private set; }

        public CopySelectItemWindow()
        {
            InitializeComponent();

            IsCancel = true;

            // Lanrimex2006_D 視覚教材 Ver1
            lblSrcDriveInfo.Content = "セットされたCD-ROMは「Lanrimex" + App.sNendo + " " + App.sKamoku + (2 == App.nCDVer ? " Ver2" : 2004 <= int.Parse(App.sNendo) ? " Ver1" : "") + "」です。";

            // Cleared before the sizes are read so the total is rebuilt only from this CD's
            // values.
            App.lDataSize = 0;

            string sSizeMB;

            // CD単位でデータサイズを取得（⇒CDから持ってこない）
            chkWord.IsChecked = chkWord.IsEnabled = lblSizeWord.IsEnabled = lblInfoWord.IsEnabled = GetDataSize(chkWord.Content.ToString(), out sSizeMB);
            lblSizeWord.Content = sSizeMB;

            chkIchitaro.IsChecked = chkIchitaro.IsEnabled = lblSizeIchitaro.IsEnabled = lblInfoIchitaro.IsEnabled = GetDataSize(chkIchitaro.Content.ToString(), out sSizeMB);
            lblSizeIchitaro.Content = sSizeMB;

            chkPDF.IsChecked = chkPDF.IsEnabled = lblSizePDF.IsEnabled = lblInfoPDF.IsEnabled = GetDataSize(chkPDF.Content.ToString(), out sSizeMB);
            lblSizePDF.Content = sSizeMB;

            chkTXT.IsChecked = chkTXT.IsEnabled = lblSizeTXT.IsEnabled = lblInfoTXT.IsEnabled = GetDataSize(chkTXT.Content.ToString(), out sSizeMB);
            lblSizeTXT.Content = sSizeMB;

            chkTXT0.IsChecked = chkTXT0.IsEnabled = lblSizeTXT0.IsEnabled = lblInfoTXT0.IsEnabled = GetDataSize(chkTXT0.Content.ToString(), out sSizeMB);
            lblSizeTXT0.Content = sSizeMB;

            chkTIF.IsChecked = chkTIF.IsEnabled = lblSizeTIF.IsEnabled = lblInfoTIF.IsEnabled = GetDataSize(chkTIF.Content.ToString(), out sSizeMB);
            lblSizeTIF.Content = sSizeMB;

            chkVOICE.IsChecked = chkVOICE.IsEnabled = lblSizeVOICE.IsEnabled = lblInfoVOICE.IsEnabled = GetDataSize(chkVOICE.Content.ToString(), out sSizeMB);
            lblSizeVOICE.Content = sSizeMB;

            // Runs after every size field is set, so the first total includes all available
            // categories.
            PutTotalDataSize();
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            App.bWord = (bool)chkWord.IsChecked;
            App.bIchitaro = (bool)chkIchitaro.IsChecked;
            App.bPDF = (bool)chkPDF.IsChecked;
            App.bTXT = (bool)chkTXT.IsChecked;
            App.bTXT0 = (bool)chkTXT0.IsChecked;
            App.bTIF = (bool)chkTIF.IsChecked;
            App.bVOICE = (bool)chkVOICE.IsChecked;

            // At least one category must be selected; returning here keeps the dialog open with
            // IsCancel still true.
            if (!App.bWord && !App.bIchitaro && !App.bPDF && !App.bTXT && !App.bTXT0 && !App.bTIF && !App.bVOICE)
            {
                MessageBox.Show("コピー元のフォルダが選択されていません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }

            IsCancel = false;
            Close();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            IsCancel = true;
            Close();
        }

        private void Window_Closed(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Each checkbox handler only refreshes the total, so App.lDataSize always tracks the
        /// current selection.
        /// </summary>
        private void chkWord_Click(object sender, RoutedEventArgs e)
        {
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

        private void chkVOICE_Click(object sender, RoutedEventArgs e)
        {
            PutTotalDataSize();
        }

        // INIファイルからサイズ取得
        private Boolean GetDataSize(String sDataType, out String sSizeMB)
        {
            Boolean bRet = false;

            sSizeMB = "";
            String sVolume = "";

            // The LANRIMEX07E_S volume takes its sizes from the LANRIMEX07E_200 section of the INI file
            // rather than its own.
            if(App.sCDVolume.Equals("LANRIMEX07E_S"))
            {
                sVolume = "LANRIMEX07E_200";
            }
            else
            {
                sVolume = App.sCDVolume;
            }

            StringBuilder sDataSize = new StringBuilder(256);
            Int64 lDataSize = 0;

            // Reads key sDataType from section sVolume in LanrimexCopyTool2.ini beside the
            // executable. A missing key yields the default "0", so the return is 1 and the size
            // parses as 0; an empty stored value returns 0 and takes the else branch.
            if (0 < GetPrivateProfileString(sVolume, sDataType, "0", sDataSize, sDataSize.Capacity, Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "LanrimexCopyTool2.ini")))
            {
                // Throws if the stored value is not a whole number.
                lDataSize = Int64.Parse(sDataSize.ToString());

                switch (sDataType)
                {
                    case "Word":
                        lSizeWord = lDataSize;
                        break;

                    case "Ichitaro":
                        lSizeIchitaro = lDataSize;
                        break;

                    case "PDF":
                        lSizePDF = lDataSize;
                        break;

                    case "TXT":
                        lSizeTXT = lDataSize;
                        break;

                    case "TXT0":
                        lSizeTXT0 = lDataSize;
                        break;

                    case "TIF":
                        lSizeTIF = lDataSize;
                        break;

                    case "VOICE":
                        lSizeVOICE = lDataSize;
                        break;
                }

                // A zero size returns false, which disables the category.
                if (0 < lDataSize)
                {
                    // Integer division truncates: 734003200 bytes / 1024 / 1024 = 700, shown as
                    // "（約700MB）"; anything under 1048576 bytes shows 0MB but still returns true.
                    sSizeMB = String.Format("（約{0:#,0}MB）", lDataSize / 1024 / 1024);
                    bRet = true;
                }
            }
            else
            {
                // Zeroes the field so a stale value is never added to the total.
                switch (sDataType)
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

                    case "VOICE":
                        lSizeVOICE = 0;
                        break;
                }
            }

            return bRet;
        }

        // コピーに必要なデータ量を表示
        private void PutTotalDataSize()
        {
            Int64 lSize = 0;

            if ((bool)chkWord.IsChecked) lSize += lSizeWord;
            if ((bool)chkIchitaro.IsChecked) lSize += lSizeIchitaro;
            if ((bool)chkPDF.IsChecked) lSize += lSizePDF;
            if ((bool)chkTXT.IsChecked) lSize += lSizeTXT;
            if ((bool)chkTXT0.IsChecked) lSize += lSizeTXT0;
            if ((bool)chkTIF.IsChecked) lSize += lSizeTIF;
            if ((bool)chkVOICE.IsChecked) lSize += lSizeVOICE;

            App.lDataSize = lSize;

            // The shown megabytes are rounded down from the byte sum, e.g. 1572864 bytes displays
            // as 1MB.
            lblSizeInfo.Content = String.Format("コピー先のハードディスクには、約{0:#,0}MBの空き容量が必要です。", lSize / 1024 / 1024);
        }
    }
}
