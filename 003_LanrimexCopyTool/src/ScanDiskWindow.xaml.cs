/*
 * Waits for the user to insert a disc and identifies it by its volume label, recording year,
 * subject and layout number in App's static fields for later windows. OK hides itself and starts a
 * one-second timer; the first tick stops the timer and runs IsGetCDROMInformation, which scans the
 * drives in a blocking loop on the UI thread while App.DoEvents keeps Cancel clickable. The shared
 * bBusy flag is how Cancel and Window_Closed stop that loop. A recognised disc closes the window
 * with IsCancel false; otherwise OK reappears for another try.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Threading;

namespace LanrimexCopyTool
{
    public partial class ScanDiskWindow : System.Windows.Window
    {
        /// <summary>
        /// Stays true unless a disc is recognised, so closing by any other route reports a cancel.
        /// </summary>
        public bool IsCancel { get; private set; }
        /// <summary>
        /// Set by OK and cleared by Cancel, by closing, or by the scan itself when it meets an
        /// unknown disc; the scan loop stops as soon as it finds it false.
        /// </summary>
        private bool bBusy;
        /// <summary>
        /// Created on each OK click and null before the first one, which Cancel and Window_Closed
        /// check for.
        /// </summary>
        private DispatcherTimer dispatcherTimer;

        public ScanDiskWindow()
        {
            InitializeComponent();

            this.IsCancel = true;

            txtMessage.Text = "Xamディスクを自動検出します。CD-ROMドライブにXamディスクをセットしてOKをクリックしてください。" + Environment.NewLine + Environment.NewLine + "もしインストーラが起動してしまったり、新しいフォルダが開いたりした場合は、それらを閉じてください。";
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // Hiding OK blocks a second scan while one runs. btnCancel_Click also reads it to tell
            // a running scan from an idle dialog.
            btnOK.Visibility = System.Windows.Visibility.Hidden;

            this.Cursor = System.Windows.Input.Cursors.AppStarting;

            // The scan starts on the first tick one second later, not inside this handler, so the
            // click returns first and the window repaints with OK hidden.
            dispatcherTimer = new DispatcherTimer(DispatcherPriority.Normal);
            dispatcherTimer.Interval = new TimeSpan(0, 0, 1);
            dispatcherTimer.Tick += new EventHandler(dispatcherTimer_Tick);
            dispatcherTimer.Start();
            // Setting bBusy after Start is fine: the tick runs on this same dispatcher thread and
            // so cannot run before this handler returns.
            bBusy = true;
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            if (dispatcherTimer != null)
            {
                // Before the first tick no scan has begun, so Cancel closes the window as it does
                // before OK.
                if (dispatcherTimer.IsEnabled) btnOK.Visibility = System.Windows.Visibility.Visible;
                dispatcherTimer.Stop();
            }
            // During a scan, this is all that Cancel does. The scan loop sees bBusy false at its
            // next drive and returns false, and the tick handler then shows OK again.
            bBusy = false;

            // OK is visible before the first click, after a failed scan, or when the timer was
            // stopped above before it ticked; only then does Cancel close the window.
            if (btnOK.Visibility == System.Windows.Visibility.Visible)
            {
                this.IsCancel = true;
                this.Close();
            }
        }

        private void Window_Closed(object sender, EventArgs e)
        {
            // A scan pending or still polling ends with the window; otherwise its loop would go on
            // after the close and keep the caller waiting.
            if (dispatcherTimer != null)
            {
                dispatcherTimer.Stop();
            }
            bBusy = false;
        }

        private void dispatcherTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first keeps the timer from firing again while the long scan below pumps
            // messages through DoEvents.
            dispatcherTimer.Stop();
            // This call blocks until a disc is recognised, a warning is shown, or Cancel or
            // closing clears bBusy.
            if (IsGetCDROMInformation())
            {
                // IsCancel false is the only success signal; the scan has already filled App's
                // disc fields.
                this.IsCancel = false;
                this.Close();
            }
            else
            {
                // A failed or cancelled scan leaves the window open with OK back and the normal
                // cursor, so the user can insert another disc and try again.
                btnOK.Visibility = System.Windows.Visibility.Visible;
                this.Cursor = null;
            }
        }

        /// <summary>
        /// This loops over all drives until a recognised Lanrimex disc is found, an unrecognised disc or
        /// CD drive is seen, or Cancel clears bBusy. On a match it fills the App disc fields and
        /// returns true.
        /// </summary>
        private bool IsGetCDROMInformation()
        {
            // Set when a ready CD drive holds a disc that matches no rule, or, in install mode, is
            // not the required one. It ends the outer loop with a warning instead of another pass.
            bool bRetry = false;

            // Cleared first, so a failed or cancelled scan leaves sCDVolume empty rather than
            // holding an earlier label.
            App.sCDVolume = "";

            // Each pass walks every drive. A pass that finds no ready CD drive sleeps and starts
            // over, so the scan keeps waiting for a disc to be inserted.
            while (true)
            {
                foreach (System.IO.DriveInfo info in System.IO.DriveInfo.GetDrives())
                {
                    // Pumping the dispatcher before each drive lets a Cancel click or the window
                    // closing run and clear bBusy while this method holds the UI thread.
                    App.DoEvents();

                    if (!bBusy)
                    {
                        return false;
                    }

                    // Drives that are not optical, and optical drives with no readable disc, are
                    // skipped and leave bRetry unchanged.
                    if (info.DriveType == System.IO.DriveType.CDRom && info.IsReady)
                    {
                        // The label is upper-cased, trimmed and padded to at least 8 characters.
                        // For example "lanrimex09b_s" becomes "LANRIMEX09B_S".
                        string sVolume = info.VolumeLabel.ToUpper().Trim().PadRight(8);
                        // The rules below read up to offset 12. They read the label padded with '0' to 13
                        // characters, so that a shorter LANRIMEX label matches none of them and is an unknown disc.
                        string sLabel = sVolume.PadRight(13, '0');
                        Console.WriteLine(sVolume);

                        // In install mode, only the required disc is accepted and any other CD
                        // aborts the scan with a warning. For LANRIMEX18E, any of its three English
                        // variants _E, _W or _S is accepted.
                        if (App.bIsLanrimexInstall)
                        {
                            if (App.sReqCDVolume.Equals("LANRIMEX" + App.SearchYearEnd.ToString("D2") + "E"))
                            {
                                // For these 13-character labels, sVolume is the label upper-cased
                                // and trimmed, with no padding added.
                                if (!sVolume.Equals("LANRIMEX" + App.SearchYearEnd.ToString("D2") + "E_E") && !sVolume.Equals("LANRIMEX" + App.SearchYearEnd.ToString("D2") + "E_W") && !sVolume.Equals("LANRIMEX" + App.SearchYearEnd.ToString("D2") + "E_S"))
                                {
                                    // break leaves the foreach at once, so later drives are not
                                    // examined and the warning follows.
                                    bRetry = true;
                                    break;
                                }
                            }
                            else
                            {
                                // sVolume is upper-case and at least 8 characters, so sReqCDVolume
                                // must have that form to match. A disc that passes this check must
                                // still be recognised by the rules below.
                                if (!sVolume.Equals(App.sReqCDVolume))
                                {
                                    bRetry = true;
                                    break;
                                }
                            }
                        }

                        // These two labels are special cases checked before the pattern rules. The
                        // second label is longer than 8 characters and is mapped to the label
                        // LANRIMEX02W_S.
                        if (sVolume.Equals("LANRIMEX07E_S"))
                        {
                            // Recorded as year 2007 English with layout number 2, although the
                            // label has the older _S form.
                            App.sCDVolume = sVolume;
                            // The drive letter comes from the root name, for example "E" from
                            // "E:\"; every rule below fills sDrive the same way.
                            App.sDrive = info.Name.Substring(0, 1);
                            App.sNendo = "2007";    // 視察用バージョン
                            App.sKamokuCd = "E";
                            App.sKamokuCdSub = "";
                            App.sKamoku = "英語";
                            App.sKamokuCdName = "English";
                            App.nCDVer = 2;
                            return true;
                        }

                        if (sVolume.Equals("020626_0403"))
                        {
                            App.sCDVolume = "LANRIMEX02W_S";
                            App.sDrive = info.Name.Substring(0, 1);
                            App.sNendo = "2002";
                            App.sKamokuCd = "W";
                            App.sKamokuCdSub = "";
                            App.sKamoku = "世界史";
                            App.sKamokuCdName = "WorldHistory";
                            // This is the same year, subject and layout that the year-05-or-less
                            // _S rule below gives for a disc labelled LANRIMEX02W_S.
                            App.nCDVer = 1;
                            return true;
                        }

                        // Years 06 to 18 with "_200" after the subject letter form the newer
                        // layout (nCDVer 2). For example LANRIMEX12E_200 gives year 2012 and subject
                        // English. Character 12 is '2' here, so the English sub-switch always takes
                        // its default branch. A non-numeric year position makes int.Parse throw.
                        if (sLabel.Substring(0, 8).Equals("LANRIMEX") && int.Parse(sLabel.Substring(8, 2)) >= 6 && int.Parse(sLabel.Substring(8, 2)) <= App.SearchYearEnd && sLabel.Substring(11).Equals("_200"))
                        {
                            // Only these eleven subject letters are accepted. A label with the
                            // year and _200 but any other letter skips the else-if rules below and
                            // counts as unknown, setting bRetry.
                            if ("BCEGHJMPVWT".IndexOf(sVolume.Substring(10, 1)) > -1)
                            {
                                App.sCDVolume = sVolume;
                                App.sDrive = info.Name.Substring(0, 1);
                                // The year is "20" plus label characters 8 and 9, so
                                // LANRIMEX12E_200 gives "2012".
                                App.sNendo = "20" + sVolume.Substring(8, 2);
                                // Each letter sets the one-letter code, an empty sub-code, the
                                // Japanese display name, and the English name that
                                // MoveSelectDirWindow uses in its registry key.
                                switch (sVolume.Substring(10, 1))
                                {
                                    case "B":
                                        App.sKamokuCd = "B";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "生物";
                                        App.sKamokuCdName = "Biology";
                                        break;
                                    case "C":
                                        App.sKamokuCd = "C";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "化学";
                                        App.sKamokuCdName = "Chemistry";
                                        break;
                                    case "E":
                                        switch (sVolume.Substring(12, 1))
                                        {
                                            case "E":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "E";
                                                App.sKamoku = "英語・東日本版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            case "W":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "W";
                                                App.sKamoku = "英語・西日本版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            case "S":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "S";
                                                App.sKamoku = "英語・全国DVD版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            default:
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "";
                                                App.sKamoku = "英語";
                                                App.sKamokuCdName = "English";
                                                break;
                                        }
                                        break;
                                    case "G":
                                        App.sKamokuCd = "G";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "地理";
                                        App.sKamokuCdName = "Geography";
                                        break;
                                    case "H":
                                        App.sKamokuCd = "H";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "日本史";
                                        App.sKamokuCdName = "History";
                                        break;
                                    case "J":
                                        App.sKamokuCd = "J";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "国語";
                                        App.sKamokuCdName = "Japanese";
                                        break;
                                    case "M":
                                        App.sKamokuCd = "M";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "数学";
                                        App.sKamokuCdName = "Mathematics";
                                        break;
                                    case "P":
                                        App.sKamokuCd = "P";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "物理";
                                        App.sKamokuCdName = "Physics";
                                        break;
                                    case "V":
                                        App.sKamokuCd = "V";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "公民";
                                        App.sKamokuCdName = "ciVics";
                                        break;
                                    case "W":
                                        App.sKamokuCd = "W";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "世界史";
                                        App.sKamokuCdName = "WorldHistory";
                                        break;
                                    case "T":
                                        App.sKamokuCd = "T";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "地学・総合";
                                        App.sKamokuCdName = "Earth";
                                        break;
                                    default:
                                        App.sKamokuCd = "";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "";
                                        App.sKamokuCdName = "";
                                        break;
                                }
                                App.nCDVer = 2;
                                return true;
                            }
                        }
                        else if (sLabel.Substring(0, 8).Equals("LANRIMEX") && int.Parse(sLabel.Substring(8, 2)) >= 6 && int.Parse(sLabel.Substring(8, 2)) <= App.SearchYearEnd && sLabel.Substring(11, 1).Equals("_") &&
                        (((!sLabel.Substring(10, 1).Equals("E") && sLabel.Substring(12, 1).Equals("S"))) ||
                        (sLabel.Substring(10, 1).Equals("E") && ((("EWS".IndexOf(sLabel.Substring(12, 1)) > -1) && (11 <= int.Parse(sLabel.Substring(8, 2)) && int.Parse(sLabel.Substring(8, 2)) <= App.SearchYearEnd)) ||
                        (("EW".IndexOf(sLabel.Substring(12, 1)) > -1) && (7 <= int.Parse(sLabel.Substring(8, 2)) && int.Parse(sLabel.Substring(8, 2)) <= 10)) ||
                        (("S".IndexOf(sLabel.Substring(12, 1)) > -1) && (6 == int.Parse(sLabel.Substring(8, 2))))))))
                        {
                            // The older layout needs "_" at character 11 and an edition letter at
                            // 12. Any subject but English needs S; English needs E, W or S for
                            // years 11 to 18, E or W for years 07 to 10, and S for year 06.
                            // LANRIMEX09E_W passes, while LANRIMEX09E_S fails here and in the
                            // checks below, so it is unknown.
                            if ("BCEGHJMPVWT".IndexOf(sVolume.Substring(10, 1)) > -1)
                            {
                                App.sCDVolume = sVolume;
                                App.sDrive = info.Name.Substring(0, 1);
                                // As in the newer layout, LANRIMEX09E_W gives sNendo "2009".
                                App.sNendo = "20" + sVolume.Substring(8, 2);
                                switch (sVolume.Substring(10, 1))
                                {
                                    case "B":
                                        App.sKamokuCd = "B";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "生物";
                                        App.sKamokuCdName = "Biology";
                                        break;
                                    case "C":
                                        App.sKamokuCd = "C";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "化学";
                                        App.sKamokuCdName = "Chemistry";
                                        break;
                                    case "E":
                                        // Character 12 is the edition letter here, so
                                        // LANRIMEX11E_W sets sub-code W and its regional display
                                        // name.
                                        switch (sVolume.Substring(12, 1))
                                        {
                                            case "E":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "E";
                                                App.sKamoku = "英語・東日本版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            case "W":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "W";
                                                App.sKamoku = "英語・西日本版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            case "S":
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "S";
                                                App.sKamoku = "英語・全国DVD版";
                                                App.sKamokuCdName = "English";
                                                break;
                                            default:
                                                App.sKamokuCd = "E";
                                                App.sKamokuCdSub = "";
                                                App.sKamoku = "英語";
                                                App.sKamokuCdName = "English";
                                                break;
                                        }
                                        break;
                                    case "G":
                                        App.sKamokuCd = "G";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "地理";
                                        App.sKamokuCdName = "Geography";
                                        break;
                                    case "H":
                                        App.sKamokuCd = "H";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "日本史";
                                        App.sKamokuCdName = "History";
                                        break;
                                    case "J":
                                        App.sKamokuCd = "J";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "国語";
                                        App.sKamokuCdName = "Japanese";
                                        break;
                                    case "M":
                                        App.sKamokuCd = "M";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "数学";
                                        App.sKamokuCdName = "Mathematics";
                                        break;
                                    case "P":
                                        App.sKamokuCd = "P";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "物理";
                                        App.sKamokuCdName = "Physics";
                                        break;
                                    case "V":
                                        App.sKamokuCd = "V";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "公民";
                                        App.sKamokuCdName = "ciVics";
                                        break;
                                    case "W":
                                        App.sKamokuCd = "W";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "世界史";
                                        App.sKamokuCdName = "WorldHistory";
                                        break;
                                    case "T":
                                        App.sKamokuCd = "T";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "地学・総合";
                                        App.sKamokuCdName = "Earth";
                                        break;
                                    default:
                                        App.sKamokuCd = "";
                                        App.sKamokuCdSub = "";
                                        App.sKamoku = "";
                                        App.sKamokuCdName = "";
                                        break;
                                }
                            }
                            App.nCDVer = 1;
                            return true;
                        }
                        else if (sLabel.Substring(0, 8).Equals("LANRIMEX") && int.Parse(sLabel.Substring(8, 2)) <= 5 && sLabel.Substring(10, 2).Equals("V2"))
                        {
                            // Labels with year digits of 05 or less and V2 at characters 10 and
                            // 11, such as LANRIMEX04V2, name a year but no subject, so every
                            // subject field is emptied and the layout is 2.
                            App.sCDVolume = sVolume;
                            App.sDrive = info.Name.Substring(0, 1);
                            // Only character 9 forms the year, so "04" gives "2004".
                            App.sNendo = "200" + sVolume.Substring(9, 1);
                            App.sKamokuCd = "";
                            App.sKamokuCdSub = "";
                            App.sKamoku = "";
                            App.sKamokuCdName = "";
                            App.nCDVer = 2;
                            return true;
                        }
                        else if (sLabel.Substring(0, 8).Equals("LANRIMEX") && int.Parse(sLabel.Substring(8, 2)) <= 5 && (sLabel.Substring(11, 2).Equals("_S") && (("BCEGHJMPVW".IndexOf(sLabel.Substring(10, 1))) > -1)))
                        {
                            // Year digits of 05 or less followed by a letter and _S, such as
                            // LANRIMEX03B_S, give year 2003 Biology with layout 1. This letter
                            // list has no T, so an Earth label of these years is unknown, and
                            // English gets no sub-code.
                            App.sCDVolume = sVolume;
                            App.sDrive = info.Name.Substring(0, 1);
                            App.sNendo = "200" + sVolume.Substring(9, 1);
                            switch (sVolume.Substring(10, 1))
                            {
                                case "B":
                                    App.sKamokuCd = "B";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "生物";
                                    App.sKamokuCdName = "Biology";
                                    break;
                                case "C":
                                    App.sKamokuCd = "C";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "化学";
                                    App.sKamokuCdName = "Chemistry";
                                    break;
                                case "E":
                                    App.sKamokuCd = "E";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "英語";
                                    App.sKamokuCdName = "English";
                                    break;
                                case "G":
                                    App.sKamokuCd = "G";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "地理";
                                    App.sKamokuCdName = "Geography";
                                    break;
                                case "H":
                                    App.sKamokuCd = "H";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "日本史";
                                    App.sKamokuCdName = "History";
                                    break;
                                case "J":
                                    App.sKamokuCd = "J";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "国語";
                                    App.sKamokuCdName = "Japanese";
                                    break;
                                case "M":
                                    App.sKamokuCd = "M";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "数学";
                                    App.sKamokuCdName = "Mathematics";
                                    break;
                                case "P":
                                    App.sKamokuCd = "P";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "物理";
                                    App.sKamokuCdName = "Physics";
                                    break;
                                case "V":
                                    App.sKamokuCd = "V";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "公民";
                                    App.sKamokuCdName = "ciVics";
                                    break;
                                case "W":
                                    App.sKamokuCd = "W";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "世界史";
                                    App.sKamokuCdName = "WorldHistory";
                                    break;
                                default:
                                    App.sKamokuCd = "";
                                    App.sKamokuCdSub = "";
                                    App.sKamoku = "";
                                    App.sKamokuCdName = "";
                                    break;
                            }
                            App.nCDVer = 1;
                            return true;
                        }
                        // A readable disc that matched no rule marks the pass for a warning. The
                        // foreach still goes on to the remaining drives, and a recognised disc
                        // found later still returns true.
                        bRetry = true;
                    }
                }
                // bRetry ends the whole scan with a warning instead of polling again. The
                // install-mode message names the required year, formatted from SearchYearEnd.
                if (bRetry)
                {
                    // Clearing bBusy ends the scan state just as Cancel does, and the tick handler
                    // then brings OK back.
                    bBusy = false;
                    if (App.bIsLanrimexInstall)
                    {
                        MessageBox.Show("Lanrimex20" + App.SearchYearEnd.ToString("D2") + "のディスクがセットされているか確認してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                    else
                    {
                        MessageBox.Show("Xamのディスクがセットされているか確認してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                    break;
                }
                else
                {
                    // No ready CD drive gave a result in this pass, so the loop waits 100 ms and
                    // rescans. DoEvents at the next drive keeps the window responsive between
                    // passes.
                    System.Threading.Thread.Sleep(100);
                }
            }
            // Reached only after a warning; a cancelled scan returns false from inside the loop.
            return false;
        }
    }
}
