/*
 * Lists, for each subject the user administers, every year whose registry data directory is set,
 * and lets the user pick one entry; the messages present these as data to move. The constructor
 * scans values DataDir00 up to the index of App.iNendoMax under the 32-bit HKLM Lanrimex key and
 * fills lstStoredData with "LanrimexYYYY  label" strings. btnOK_Click only parses the chosen
 * string back into subject and year and publishes them through the static App fields; it reads no
 * registry value and leaves App.sSrcPath alone. The caller checks IsCancel once the window has
 * closed.
 */
using System;
using System.Data;
using System.Windows;
using System.Windows.Controls;

namespace LanrimexCopyTool
{
    /// <summary>
    /// MoveSelectDataWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class MoveSelectDataWindow : Window
    {
        /// <summary>
        /// Read by the caller after the window closes. It is true from construction and is cleared
        /// only when OK is pressed with an entry selected.
        /// </summary>
        public bool IsCancel { get; private set; }

        /// <summary>
        /// Fills the list while the window is being created, so App.iNendoMax and the App.bAdmin
        /// flags must be set before this window is constructed.
        /// </summary>
        public MoveSelectDataWindow()
        {
            InitializeComponent();

            // Starts as a cancel, so that an early close from the empty-list check, or from the
            // title bar, is reported to the caller as cancelled.
            IsCancel = true;

            // Key name carries the last two digits of App.iNendoMax, e.g. 2019 gives
            // "SOFTWARE\LANRILOR\Lanrimex2019".
            string sSubKey = "SOFTWARE\\LANRILOR\\Lanrimex20" + (App.iNendoMax - 2000).ToString("D2");
            // Set when any block below adds an entry; if it is still false at the end, the dialog
            // has nothing to show.
            bool bFlg = false;

            lstStoredData.Items.Clear();
            // Reads through the 32-bit registry view of HKLM, which makes a 64-bit process see the
            // same keys as a 32-bit one.
            using (Microsoft.Win32.RegistryKey hklm = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32))
            {
                // The subject blocks share one shape and run only for subjects whose App.bAdmin
                // flag is true. Their fixed order groups the list by subject, with years ascending
                // inside each group.
                if (App.bAdminBiology == true)
                {
                    // A subject key that does not exist comes back as null from OpenSubKey, and
                    // that subject contributes no entries.
                    Microsoft.Win32.RegistryKey myKey = hklm.OpenSubKey(sSubKey + "\\Biology");
                    if (myKey != null)
                    {
                        // Checks years 2000 up to App.iNendoMax: i runs from 0 to its last two
                        // digits inclusive. For example, 2019 gives i = 0..19, which is 20 values.
                        for (int i = 0; i <= (App.iNendoMax - 2000); i++)
                        {
                            // The empty-string default stands in for a missing value and fails the
                            // length test that follows.
                            string sPath = myKey.GetValue("DataDir" + i.ToString("D2"), "").ToString();
                            // A value needs at least three characters to count as stored data.
                            if (2 < sPath.Length)
                            {
                                // Entry text format "LanrimexYYYY  label" is parsed back in btnOK_Click
                                // by position and label; keep both in step.
                                lstStoredData.Items.Add("Lanrimex" + (2000 + i).ToString("D4") + "  生物");
                                bFlg = true;
                            }
                        }
                        // Only the subject key is closed here; the base key is released by the
                        // using statement.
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
            // When not a single entry was found, the user is told there is nothing to move and the
            // constructor closes the window with IsCancel still true.
            if (bFlg == false)
            {
                System.Windows.MessageBox.Show("移動できるデータがありません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                IsCancel = true;
                this.Close();
            }
        }

        /// <summary>
        /// Publishes the selected subject and year through App.sKamoku, App.sKamokuCd,
        /// App.sKamokuCdName and App.sNendo, then closes as accepted. No registry access happens
        /// here.
        /// </summary>
        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // Without a selection, a warning is shown and the window stays open.
            if (lstStoredData.SelectedIndex < 0)
            {
                System.Windows.MessageBox.Show("移動するデータを選択してください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }
            // Each branch searches the entry text for one subject label, and the first match wins.
            // None of the current labels contains another, so the branch order does not change the
            // result today.
            if (-1 < lstStoredData.SelectedItem.ToString().IndexOf("生物"))
            {
                App.sKamoku = "生物";
                // App.sKamokuCdName gets the same name as the subkey the constructor opened for
                // this label, keeping the two in step for code that reuses it.
                App.sKamokuCd = "B";
                App.sKamokuCdName = "Biology";
                // Characters 8 to 11 of the entry are the year, e.g. "Lanrimex2020  化学" gives "2020".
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
                // Text with no known label empties all four fields, and the dialog still closes
                // with IsCancel false.
                App.sKamoku = "";
                App.sKamokuCd = "";
                App.sKamokuCdName = "";
                App.sNendo = "";
            }


            // Set for any selected entry, whether or not a label matched above.
            IsCancel = false;

            this.Close();
        }

        /// <summary>
        /// Closes with IsCancel true and does not touch any App field.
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
