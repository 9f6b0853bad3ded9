/*
 * Lists, for each subject the user administers, every year whose data directory is set in the
 * registry, and lets the user pick one entry; the messages present these as data to delete. The
 * constructor reads values DataDir00 up to the index of App.iNendoMax under the 32-bit HKLM
 * Lanrimex key and fills lstStoredData with "LanrimexYYYY  label" strings. btnOK_Click parses the
 * chosen string back into subject and year, publishes them through the static App fields, and
 * reads App.sSrcPath from the same registry value. After the window closes, the caller checks
 * IsCancel, which is false only when a selection was made and its path was read.
 */
using System;
using System.Data;
using System.Windows;
using System.Windows.Controls;

namespace LanrimexCopyTool
{
    /// <summary>
    /// DeleteSelectDataWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class DeleteSelectDataWindow : Window
    {
        /// <summary>
        /// Result flag for the caller. It starts true and is cleared only in btnOK_Click, after the
        /// subject, year and source path have all been set on App. Closing the window any other way
        /// leaves it true.
        /// </summary>
        public bool IsCancel { get; private set; }

        /// <summary>
        /// Builds the list from the registry while the window is being created, so App.iNendoMax
        /// and the App.bAdmin flags must already be set before this window is constructed.
        /// </summary>
        public DeleteSelectDataWindow()
        {
            InitializeComponent();

            // Set before any list work, so that closing early reads as a cancel, whether from the
            // empty-list check below or from the title bar.
            IsCancel = true;

            // Key name carries the last two digits of App.iNendoMax, e.g. 2024 gives
            // "SOFTWARE\LANRILOR\Lanrimex2024".
            string sSubKey = "SOFTWARE\\LANRILOR\\Lanrimex20" + (App.iNendoMax - 2000).ToString("D2");
            // Becomes true as soon as any subject block adds an entry; it decides whether the
            // dialog has anything to offer.
            bool bFlg = false;

            lstStoredData.Items.Clear();
            // Every lookup goes through the 32-bit registry view of HKLM, so a 64-bit process
            // reads the same keys a 32-bit one would. btnOK_Click opens the same view.
            using (Microsoft.Win32.RegistryKey hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32))
            {
                // Each subject block below has the same shape and runs only when that subject's
                // App.bAdmin flag is true. The blocks run in a fixed order, so the list is grouped
                // by subject and, within each group, ordered by year.
                if (App.bAdminBiology == true)
                {
                    // OpenSubKey returns null when the subject key does not exist, and that
                    // subject is then skipped without an error.
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Biology");
                    if (myKey != null)
                    {
                        // The index runs from 0 up to the last two digits of App.iNendoMax,
                        // inclusive, and each i stands for year 2000 + i. For example, 2024 checks
                        // DataDir00 through DataDir24, which is 25 values.
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            // A missing value comes back as the empty-string default, so it simply
                            // fails the length test below.
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            // Only a value longer than two characters counts as stored data;
                            // empty, one-character and two-character values are passed over.
                            if (2 < sPath.Length)
                            {
                                // Entry text is "Lanrimex" plus a four-digit year plus two spaces and
                                // the subject label; btnOK_Click reads the year back at index 8
                                // and finds the subject by its label, so this format must stay in
                                // step.
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  生物");
                                bFlg = true;
                            }
                        }
                        // The subject key is closed inside its block, while the base key is
                        // released by the using statement.
                        myKey.Close();
                    }
                }
                if (App.bAdminChemistry == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Chemistry");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  化学");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminEnglish == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\English");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  英語");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminGeography == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Geography");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  地理");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminHistory == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\History");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  日本史");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminJapanese == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Japanese");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  国語");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminMathematics == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Mathematics");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  数学");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminPhysics == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Physics");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  物理");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminciVics == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\ciVics");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  公民");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminWorldHistory == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\WorldHistory");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  世界史");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                if (App.bAdminEarth == true)
                {
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Earth");
                    if (myKey != null)
                    {
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            if (2 < sPath.Length)
                            {
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  地学・総合");
                                bFlg = true;
                            }
                        }
                        myKey.Close();
                    }
                }
                hklm.Close();
            }
            // When no entry was added, the user is told there is nothing to delete and the window
            // closes from the constructor with IsCancel still true, so the caller handles it like
            // a cancel.
            if (bFlg == false)
            {
                System.Windows.MessageBox.Show("削除できるデータがありません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                IsCancel = true;
                this.Close();
            }
        }

        /// <summary>
        /// Turns the selected list text back into a subject and a year, stores them in the App
        /// fields, then reads the matching data directory into App.sSrcPath. The dialog closes as
        /// accepted only if all of this succeeds.
        /// </summary>
        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // With nothing selected, a warning is shown and the window stays open for another try.
            if (lstStoredData.SelectedIndex < 0)
            {
                System.Windows.MessageBox.Show("削除するデータを選択してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // The subject is found by searching the entry text for each label in turn, and the
            // first hit wins. No current label contains another, but a new label that contained an
            // existing one would be caught by the earlier branch.
            if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("生物"))
            {
                App.sKamoku = "生物";
                // Each branch sets a one-letter code and a name. The name must equal the subkey
                // the constructor opened for that label, because the registry read below reopens
                // the key by App.sKamokuCdName.
                App.sKamokuCd = "B";
                App.sKamokuCdName = "Biology";
                // Characters 8 to 11 of "LanrimexYYYY  label" are the year, e.g. "Lanrimex2021  生物" gives
                // "2021".
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("化学"))
            {
                App.sKamoku = "化学";
                App.sKamokuCd = "C";
                App.sKamokuCdName = "Chemistry";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("英語"))
            {
                App.sKamoku = "英語";
                App.sKamokuCd = "E";
                App.sKamokuCdName = "English";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("地理"))
            {
                App.sKamoku = "地理";
                App.sKamokuCd = "G";
                App.sKamokuCdName = "Geography";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("日本史"))
            {
                App.sKamoku = "日本史";
                App.sKamokuCd = "H";
                App.sKamokuCdName = "History";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("国語"))
            {
                App.sKamoku = "国語";
                App.sKamokuCd = "J";
                App.sKamokuCdName = "Japanese";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("数学"))
            {
                App.sKamoku = "数学";
                App.sKamokuCd = "M";
                App.sKamokuCdName = "Mathematics";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("物理"))
            {
                App.sKamoku = "物理";
                App.sKamokuCd = "P";
                App.sKamokuCdName = "Physics";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("公民"))
            {
                App.sKamoku = "公民";
                App.sKamokuCd = "V";
                App.sKamokuCdName = "ciVics";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("世界史"))
            {
                App.sKamoku = "世界史";
                App.sKamokuCd = "W";
                App.sKamokuCdName = "WorldHistory";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("地学・総合"))
            {
                App.sKamoku = "地学・総合";
                App.sKamokuCd = "T";
                App.sKamokuCdName = "Earth";
                App.sNendo = lstStoredData.SelectedItem.ToString().Substring(8, 4);
            }
            else
            {
                // Text without any known label leaves all four fields empty, and the year parse
                // below then throws into the catch.
                App.sKamoku = "";
                App.sKamokuCd = "";
                App.sKamokuCdName = "";
                App.sNendo = "";
            }


            // Opening the key and reading the value share one try block, so a missing subject key
            // (a null key) or an unparsable year ends in the same handler as a registry access
            // error.
            try
            {
                using (Microsoft.Win32.RegistryKey hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32))
                {
                    // The path is rebuilt the same way as in the constructor: the Lanrimex key for
                    // App.iNendoMax plus the subject's subkey name.
                    Microsoft.Win32.RegistryKey key = hklm.OpenSubKey("SOFTWARE\\LANRILOR\\Lanrimex20" + (App.iNendoMax - 2000).ToString("D2") + "\\" + App.sKamokuCdName, Microsoft.Win32.RegistryKeyPermissionCheck.Default);

                    // The value name is the year minus 2000 in two digits, so sNendo "2021" gives
                    // DataDir21, the same value the constructor found for that entry. Its text
                    // becomes the source path the caller uses.
                    App.sSrcPath = key.GetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "").ToString();

                    key.Close();

                    hklm.Close();
                }
            }
            catch
            {
                // On any failure the user is warned, and the method returns before IsCancel is
                // cleared, so the dialog stays open. The subject and year fields set above keep
                // their new values.
                System.Windows.MessageBox.Show("レジストリにアクセスできません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // Reached only after App.sSrcPath was read, so the caller may rely on the App subject,
            // year and path fields.
            IsCancel = false;

            this.Close();
        }

        /// <summary>
        /// Closes without touching any App field, leaving IsCancel true.
        /// </summary>
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            IsCancel = true;

            this.Close();
        }

        private void Window_Closed(object sender, EventArgs e)
        {
            
        }
    }
}
