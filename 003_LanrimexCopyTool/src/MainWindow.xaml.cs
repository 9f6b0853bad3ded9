/*
 * Copies question data from an inserted disc to a hard-disk folder, moves that data to another
 * folder, or deletes it, and records each result in the registry. The constructor reads
 * command-line switches and the per-subject "UserLevel" registry values into App flags, and closes
 * the window when no subject is marked admin. btnCopyClick, btnMoveClick and btnDeleteClick each
 * walk a small step machine of dialogs that fill App fields such as sNendo, sKamokuCd, sSrcPath,
 * sDstPath and lDataSize. They then call CopyToHD, MoveToHD or DeleteHD, which pass a
 * double-null-terminated path list to SHFileOperation. The bBusy field makes the buttons ignore
 * clicks while a drive query or shell operation runs.
 */
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;

namespace LanrimexCopyTool
{
	/// <summary>
	/// MainWindow.xaml の相互作用ロジック
	/// </summary>
	public partial class MainWindow : Window
	{
		/// <summary>
		/// Null-separated list of source folders built by CopyToHD, MoveToHD and DeleteHD, then
		/// handed to SHFileOperation as pFrom.
		/// </summary>
		private string sSrcDir = "";
		/// <summary>
		/// Destination passed as pTo, ending in two null characters because SHFileOperation reads
		/// pTo as a double-null-terminated list.
		/// </summary>
		private string sDstDir = "";
		/// <summary>
		/// True while a drive query or shell file operation runs; the Copy, Move, Delete and Exit
		/// handlers return at once when it is set.
		/// </summary>
		private bool bBusy = false;

		/// <summary>
		/// After the switches are parsed, the constructor either closes the window, leaves it open
		/// for interactive use, or runs the copy flow once and closes it when started with /setup:.
		/// </summary>
		public MainWindow()
		{
			InitializeComponent();
			// The arguments are joined with single spaces, so the switches below are found by
			// substring search over the whole command line and are matched without regard to case.
			if (App.CommandLineArgs.Length > 0)
			{
				string sCmd = string.Join(" ", App.CommandLineArgs);
				// Read first, so that App restarts the path on every exit, a refused start included.
				if (sCmd.ToLower().IndexOf("/restart:") > -1)
				{
					// Everything after "/restart:" is taken, up to the end of the command line, so
					// later switches become part of this value.
					App.sRebootProcess = sCmd.Substring(sCmd.ToLower().IndexOf("/restart:") + "/restart:".Length);
				}
				if (sCmd.ToLower().IndexOf("/setup:") > -1)
				{
					// Any answer other than Yes closes the window before the volume name is read
					// or the registry is checked.
					if (MessageBoxResult.Yes != MessageBox.Show("問題データもインストールしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes, MessageBoxOptions.ServiceNotification))
					{
						Close();
						return;
					}
					// The volume name runs from just after "/setup:" to the next space, or to the
					// end. For example, "/setup:LANRIMEX18 /x" gives "LANRIMEX18".
					int nTop = sCmd.ToLower().IndexOf("/setup:") + "/setup:".Length;
					// The search for the space starts at nTop, so spaces before the switch do not
					// end the name.
					int nEnd = sCmd.ToLower().IndexOf(" ", nTop);
					if (nEnd > -1)
					{
						App.sReqCDVolume = sCmd.Substring(nTop, nEnd - nTop);
					}
					else
					{
						App.sReqCDVolume = sCmd.Substring(nTop);
					}
					// This flag later makes the constructor run the copy flow on its own, and it
					// changes which messages the copy flow shows.
					App.bIsLanrimexInstall = true;
				}
			}
			// The year is built from 18 in two digits, so the key is "Software\LANRILOR\Lanrimex2018".
			string sRegKeyPath = @"Software\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2");
			bool bFind = false;
			// The 32-bit registry view is opened explicitly, so the same keys are read on 32-bit
			// and 64-bit Windows.
			using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32))
			{
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Biology"))
				{
					if (regKey != null)
					{
						// A missing "UserLevel" value reads as an empty string, which leaves the
						// subject's admin flag unset.
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						// ToLower makes the test case-insensitive, so "Admin" and "ADMIN" both
						// count.
						if (sUserLevel.ToLower().Equals("admin"))
						{
							// bFind becomes true as soon as any one subject is admin; each subject
							// keeps its own flag for the later check in btnCopyClick.
							bFind = App.bAdminBiology = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Chemistry"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminChemistry = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\English"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminEnglish = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Geography"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminGeography = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\History"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminHistory = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Japanese"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminJapanese = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Mathematics"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminMathematics = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Physics"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminPhysics = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\ciVics"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminciVics = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\WorldHistory"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminWorldHistory = true;
						}
					}
				}
				using (var regKey = regKey2.OpenSubKey(sRegKeyPath + @"\Earth"))
				{
					if (regKey != null)
					{
						string sUserLevel = regKey.GetValue("UserLevel", "").ToString();
						regKey.Close();
						if (sUserLevel.ToLower().Equals("admin"))
						{
							bFind = App.bAdminEarth = true;
						}
					}
				}
				regKey2.Close();
			}
			// Without at least one admin subject the tool cannot copy anything, so it warns and
			// closes.
			if (!bFind)
			{
				MessageBox.Show("Lanrimex20" + App.SearchYearEnd.ToString("D2") + "がインストールされていないか、" + Environment.NewLine +
								"Lanrimex20" + App.SearchYearEnd.ToString("D2") + "をインストールした管理者権限でログインしていないため、" + Environment.NewLine +
								"続行することができません。" + Environment.NewLine +
								"お確かめの上で再度お試しください。",
					"Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
				Close();
				return;
			}

			// Show makes this window the visible owner of the dialogs that the copy flow opens,
			// before btnCopyClick runs from inside the constructor.
			if (App.bIsLanrimexInstall)
			{
				Show();
				btnCopyClick();
			}
			if (App.bIsLanrimexInstall)
			{
				Close();
				return;
			}
		}

		private void Window_Closed(object sender, EventArgs e)
		{
		}

		#region "イベント"
		/// <summary>
		/// The help file name comes from the HELP section, FILE key of LanrimexCopyTool2.ini in the
		/// executable's folder, and the file is opened with its associated program.
		/// </summary>
		private void btnHelp_Click(object sender, RoutedEventArgs e)
		{
			StringBuilder sbuf = new StringBuilder(256);
			// GetPrivateProfileString returns the number of characters copied into the
			// 256-character buffer, so 0 means the key is missing or empty.
			if (GetPrivateProfileString("HELP", "FILE", "", sbuf, sbuf.Capacity, Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "LanrimexCopyTool2.ini")) > 0)
			{
				try
				{
					// The name from the ini file is combined with the executable's folder, so a
					// relative name such as "help.pdf" resolves next to the tool.
					Process.Start(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), sbuf.ToString()));
				}
				catch
				{
					MessageBox.Show("ヘルプファイルが開けません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
				}
			}
			else
			{
				MessageBox.Show("ヘルプファイル名が取得できません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
			}
		}

		private void btnCopy_Click(object sender, RoutedEventArgs e)
		{
			btnCopyClick();

		}

		private void btnMove_Click(object sender, RoutedEventArgs e)
		{
			btnMoveClick();
		}

		private void btnDelete_Click(object sender, RoutedEventArgs e)
		{
			btnDeleteClick();
		}

		/// <summary>
		/// Closing is ignored while bBusy is set.
		/// </summary>
		private void btnExit_Click(object sender, RoutedEventArgs e)
		{
			if (bBusy) return;

			Close();
		}
		#endregion

		#region "処理"
		/// <summary>
		/// コピー処理
		/// </summary>
		private void btnCopyClick()
		{
			// Set only when the old Ver2 selection window has accepted a choice; STEP1 reads it to
			// decide whether going back should reopen that window.
			bool bRestart = false;
			if (bBusy) return;

			// Each pass handles one disc, and the loop ends only when the user declines to copy
			// another disc or an earlier step returns.
			while (true)
			{
				bool bRet;

				// ScanDiskWindow fills App.sCDVolume, nCDVer, sDrive, sNendo, sKamokuCd, sKamoku
				// and sKamokuCdName, which the rest of this method reads.
				ScanDiskWindow sdWin = new ScanDiskWindow();
				sdWin.Owner = this;
				sdWin.ShowDialog();
				if (sdWin.IsCancel)
				{
					return;
				}

				// Writes the values read from the disc to the console output only; nothing below
				// reads them back.
				Console.WriteLine("----------------------------------");
				Console.WriteLine("[" + App.sCDVolume + "]");
				Console.WriteLine(string.Format("[{0}]", App.nCDVer));
				Console.WriteLine("[" + App.sDrive + "]");
				Console.WriteLine("[" + App.sNendo + "]");
				Console.WriteLine("[" + App.sKamokuCd + "]");
				Console.WriteLine("[" + App.sKamokuCdSub + "]");
				Console.WriteLine("[" + App.sKamoku + "]");
				Console.WriteLine("[" + App.sKamokuCdName + "]");
				Console.WriteLine("----------------------------------");

				// Set by STEP1 when an old Ver2 disc goes back past the folder step, so that the
				// subject selection and the checks below run again.
				bool bSelectAgain;
				do
				{
					bSelectAgain = false;
					// Discs older than 2006 at version 2 choose their subject in a separate
					// window, and that choice sets App.sKamokuCd.
					if ((int.Parse(App.sNendo) < 2006) && (App.nCDVer == 2))
					{
						CopySelectItemV2Window siV2Win = new CopySelectItemV2Window();
						// With no subject to offer, the constructor closes the window and leaves IsCancel false.
						if (siV2Win.IsCancel)
						{
							siV2Win.Owner = this;
							siV2Win.ShowDialog();
						}
						if (siV2Win.IsCancel)
						{
							return;
						}
						// An empty subject code after the selection means no subject could be
						// chosen, and the copy is refused.
						if (App.sKamokuCd.Equals(""))
						{
							MessageBox.Show("セットされたCD-ROMは「Lanrimex" + App.sNendo + " Ver2」です。" + Environment.NewLine +
											"このCD-ROMのデータをコピーする権限がありません。" + Environment.NewLine +
											string.Format("Lanrimex20{0} のインストールを先に行ってください。", App.SearchYearEnd) + Environment.NewLine +
											"インストールを行った方がこのツールをご利用できます。",
								"Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
							return;
						}
						// Lets STEP1 go straight to the folder step the first time after this
						// selection.
						bRestart = true;
					}
					else
					{
						bRet = false;
						// Maps the one-letter subject code from the disc to the admin flag read in
						// the constructor; for example "M" uses bAdminMathematics, and any letter
						// not listed leaves bRet false, so the copy is refused.
						switch (App.sKamokuCd)
						{
							case "B":
								bRet = App.bAdminBiology;
								break;
							case "C":
								bRet = App.bAdminChemistry;
								break;
							case "E":
								bRet = App.bAdminEnglish;
								break;
							case "G":
								bRet = App.bAdminGeography;
								break;
							case "H":
								bRet = App.bAdminHistory;
								break;
							case "J":
								bRet = App.bAdminJapanese;
								break;
							case "M":
								bRet = App.bAdminMathematics;
								break;
							case "P":
								bRet = App.bAdminPhysics;
								break;
							case "V":
								bRet = App.bAdminciVics;
								break;
							case "W":
								bRet = App.bAdminWorldHistory;
								break;
							case "T":
								bRet = App.bAdminEarth;
								break;
						}
						// A subject that was not found as admin in the registry cannot be copied.
						if (!bRet)
						{
							MessageBox.Show("セットされたCD-ROMは「Lanrimex" + App.sNendo + " " + App.sKamoku + "」です。" + Environment.NewLine +
											"このCD-ROMのデータをコピーする権限がありません。" + Environment.NewLine +
											string.Format("Lanrimex20{0} {1} のインストールを先に行ってください。", App.SearchYearEnd, App.sKamoku) + Environment.NewLine +
											"インストールを行った方がこのツールをご利用できます。",
								"Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
							return;
						}
					}

					#region "問題データコピーのみ"
					// For the latest year, IsExistCopydata returns the CopyStatus value, which
					// holds the version of the last disc copied. A Ver1 disc then reads 1 as
					// already installed and 2 as newer data present.
					if (int.Parse(App.sNendo) == App.iNendoMax)
					{
						if (1 == App.nCDVer)
						{
							// Result 0 goes on with no question, 1 or 2 asks whether to overwrite,
							// and any other value stops.
							switch (IsExistCopydata())
							{
								case 0:
									break;
								case 1:
									if (MessageBoxResult.Yes == MessageBox.Show("すでにこのCDの問題データはインストールされています。上書きしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
									{
										break;
									}
									return;
								case 2:
									if (MessageBoxResult.Yes == MessageBox.Show("このCDよりも新しい問題データがインストールされています。上書きしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
									{
										break;
									}
									return;
								default:
									return;
							}
						}
						else
						{
							// For a Ver2 disc of the latest year, status 1 means Ver1 data is in
							// place and the copy goes on, 0 means nothing is installed yet and the
							// copy stops, and 2 means this disc was already copied.
							if (App.bIsLanrimexInstall)
							{
								switch (IsExistCopydata())
								{
									case 1:
										break;
									case 0:
										MessageBox.Show("問題データがハードディスクにインストールされていないため、" + Environment.NewLine +
														"ここでは問題データをインストールできません。" + Environment.NewLine +
														"インストール終了後、次の手順で問題データをインストールしてください。" + Environment.NewLine +
														Environment.NewLine +
														"【手順】" + Environment.NewLine +
														string.Format("Lanrimex20{0}を起動し、「ツール」→「オプション」から、「問題データのインストール」を実行後、", App.SearchYearEnd) + Environment.NewLine +
														string.Format("Lanrimex20{0}Ver1.0→2.0の順でCD-ROMを挿入し問題データをコピーしてください。", App.SearchYearEnd) + Environment.NewLine +
														"詳しくはVer2.0CD-ROM挿入時に自動起動する画面でご確認ください。",
											"問題データがハードディスクにインストールされていません", MessageBoxButton.OK, MessageBoxImage.Warning);
										return;
									case 2:
										if (MessageBoxResult.Yes == MessageBox.Show("すでにこのCDの問題データはインストールされています。上書きしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
										{
											break;
										}
										return;
									default:
										return;
								}
							}
							else
							{
								switch (IsExistCopydata())
								{
									case 1:
										break;
									case 0:
										MessageBox.Show(string.Format("先にXam20{0}Ver1.0問題データをインストールしてください", App.SearchYearEnd), "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
										return;
									case 2:
										if (MessageBoxResult.Yes == MessageBox.Show("すでにこのCDの問題データはインストールされています。上書きしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
										{
											break;
										}
										return;
									default:
										return;
								}
							}
						}
					}
					else if (2 == App.nCDVer)
					{
						// For earlier years, IsExistCopydata returns 1 only when matching files
						// exist, so a Ver2 disc needs the Ver1 data on disk first.
						switch (IsExistCopydata())
						{
							case 1:
								break;
							case 0:
								MessageBox.Show("先にVer1問題データをインストールしてください。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
								return;
							default:
								return;
						}
					}
					else
					{
						// A disc whose data is not yet on disk copies with no question; data
						// already present asks whether to overwrite.
						switch (IsExistCopydata())
						{
							case 0:
								break;
							case 1:
								if (MessageBoxResult.Yes != MessageBox.Show("すでにこのCDの問題データはインストールされています。上書きしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
								{
									return;
								}
								break;
							default:
								return;
						}
					}
					#endregion

					// Free bytes on the destination drive, filled in STEP3 only when the drive is
					// ready.
					long lFreeSpace = 0;
					// Step index: 0 chooses items, 1 chooses the destination folder, 2 checks the
					// drive, 3 asks for confirmation, and -1 leaves the loop to start the copy.
					int nIndex = 0;
					do
					{
						// A cancel in the folder step moves back here, so the item choice can be
						// made again.
						if (nIndex == 0)
						{
							#region "STEP1"
							// Old Ver2 discs have no item window here; their choice was made in
							// the V2 selection window above.
							if (int.Parse(App.sNendo) < 2006 && App.nCDVer == 2)
							{
								// Coming back here after the folder step has cleared bRestart
								// means the user went back, so the outer loop runs the V2
								// selection again.
								if (!bRestart)
								{
									bSelectAgain = true;
									break;
								}
								++nIndex;
							}
							else
							{
								// コピー対象項目選択
								CopySelectItemWindow siWin = new CopySelectItemWindow();
								siWin.Owner = this;
								siWin.ShowDialog();
								if (siWin.IsCancel)
								{
									return;
								}
								++nIndex;
							}
							#endregion
						}

						if (nIndex == 1)
						{
							#region "STEP2"
							// Cleared on entering the folder step, so any later return to STEP1
							// counts as going back.
							bRestart = false;
							//コピー先フォルダ選択
							CopySelectDirWindow dirWin = new CopySelectDirWindow();
							dirWin.Owner = this;
							dirWin.ShowDialog();
							// Cancel goes back one step; continue re-tests the loop condition,
							// which is still true at index 0.
							if (dirWin.IsCancel)
							{
								--nIndex;
								continue;
							}
							++nIndex;
							#endregion
						}

						if (nIndex == 2)
						{
							#region "STEP3"
							// bBusy is held only around the drive query, so Exit and the other
							// buttons stay ignored while it runs.
							bBusy = true;
							// The drive is taken from the first character of the chosen path, so a
							// path such as "E:\Xam" checks drive E.
							DriveInfo driveInfo = new DriveInfo(App.sDstPath.Substring(0, 1));
							bRet = driveInfo.IsReady;
							if (bRet)
							{
								lFreeSpace = driveInfo.AvailableFreeSpace;
							}
							bBusy = false;
							if (!bRet)
							{
								MessageBox.Show("コピー先フォルダにアクセスできません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
								--nIndex;
								continue;
							}
							// Space equal to the data size also counts as too little, so the free
							// space must be strictly larger than App.lDataSize.
							if (lFreeSpace <= App.lDataSize)
							{
								MessageBox.Show("コピー先フォルダの空き容量が足りません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
								--nIndex;
								continue;
							}
							++nIndex;
							#endregion
						}

						if (nIndex == 3)
						{
							#region "STEP4"
							// No returns to the folder step rather than to the item step; Yes sets
							// -1, which ends the step loop.
							if (MessageBoxResult.No == MessageBox.Show("コピーを開始しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
							{
								nIndex = 1;
							}
							else
							{
								nIndex = -1;
							}
							#endregion
						}
					} while (nIndex >= 0);
				} while (bSelectAgain);

				// Runs once; the loop only gives the copy, registry and message steps a block that
				// break can leave early.
				while (true)
				{
					// When the copy fails, the registry is not touched.
					if (!CopyToHD())
					{
						MessageBox.Show("コピーを中断しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
						break;
					}
					try
					{
						// OpenSubKey returns null when the subject key does not exist, and the
						// SetValue on it then throws, which the catch below reports as a registry
						// failure.
						using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
						{
							using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.ReadWriteSubTree))
							{
								// The value name carries the year as two digits after subtracting
								// 2000, so year 2005 writes "DataDir05" with the destination
								// folder.
								regKey.SetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), App.sDstPath);
								if (int.Parse(App.sNendo) == App.iNendoMax)
								{
									// The disc version is written as the status after a copy.
									// IsExistCopydata reads this back for 2018 discs.
									regKey.SetValue("CopyStatus" + App.SearchYearEnd.ToString("D2"), App.nCDVer.ToString());
								}
							}
						}
						// The current user's "SelectYY" value is set to the string "true" for the
						// copied year.
						using (var regKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32))
						{
							using (var key = regKey.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.ReadWriteSubTree))
							{
								key.SetValue("Select" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "true");
							}
						}
						// The Earth subject also writes the same values under the "General" key.
						if (App.sKamokuCdName.Equals("Earth"))
						{
							using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
							{
								using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\General", RegistryKeyPermissionCheck.ReadWriteSubTree))
								{
									regKey.SetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), App.sDstPath);
									if (int.Parse(App.sNendo) == App.iNendoMax)
									{
										regKey.SetValue("CopyStatus" + App.SearchYearEnd.ToString("D2"), App.nCDVer.ToString());
									}
								}
							}
							using (var regKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32))
							{
								using (var key = regKey.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\General", RegistryKeyPermissionCheck.ReadWriteSubTree))
								{
									key.SetValue("Select" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "true");
								}
							}
						}
					}
					catch
					{
						MessageBox.Show("レジストリに登録できませんでした。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
						break;
					}
					MessageBox.Show("コピーを完了しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Asterisk);
					break;
				}
				// Declining ends the method; Yes starts the loop again with a new disc scan.
				if (MessageBoxResult.Yes != MessageBox.Show("別のディスクをコピーしますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
					return;
			}
		}

		/// <summary>
		/// HDDにすでにデータがコピーされているか調べる
		/// </summary>
		/// <returns>0=コピーされていない 1=コピーされている 2=210で新しいデータがすでに存在する</returns>
		private int IsExistCopydata()
		{
			// Stays 0 unless the registry or the files show data, and the catch also resets it to
			// 0.
			int nRet = 0;
			string sDir = "";
			string sCDKey = "";
			try
			{
				// The latest year is judged only by the CopyStatus registry value, which is the
				// version written after the last copy, or 0 when the value is absent.
				if (int.Parse(App.sNendo) == App.iNendoMax)
				{
					using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
					{
						using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName))
						{
							// A missing key makes regKey null and GetValue throw, which the catch
							// turns into 0.
							nRet = int.Parse(regKey.GetValue("CopyStatus" + App.SearchYearEnd.ToString("D2"), "0").ToString());
						}
						regKey2.Close();
					}
				}
				else
				{
					// Earlier years are judged by the files inside the folder recorded in
					// "DataDirYY" for that year.
					using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
					{
						using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName))
						{
							sDir = regKey.GetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "").ToString();
							regKey.Close();
						}
					}
					// A path shorter than three characters, such as the empty default, cannot hold
					// a drive root like "C:\", so the method returns 0.
					if (3 <= sDir.Length)
					{
						if ((2000 <= int.Parse(App.sNendo) && int.Parse(App.sNendo) <= App.iNendoMax))
						{
							// The year offset picks one letter from the 19-letter string, so 2003
							// gives offset 3, letter "D", and key "D000"; offsets 0 to 18 are
							// covered.
							sCDKey = "ABCDEFGHJKLMNPQRSTU".Substring(int.Parse(App.sNendo) - 2000, 1) + "000";
						}
						else
						{
							sCDKey = "";
							return nRet;
						}
						// Files are looked for in "TXT\D000" with names such as "D000B*.txt" for
						// subject B, and any match returns 1.
						string[] fileList = Directory.GetFiles(Path.Combine(sDir, "TXT", sCDKey), sCDKey + App.sKamokuCd + "*.txt");
						if (fileList.Length > 0)
						{
							return 1;
						}
						// For subject code "V", files starting with K, L or S after the key also
						// count as existing data.
						if (App.sKamokuCd.Equals("V"))
						{
							fileList = Directory.GetFiles(Path.Combine(sDir, "TXT", sCDKey), sCDKey + "K*.txt");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "TXT", sCDKey), sCDKey + "L*.txt");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "TXT", sCDKey), sCDKey + "S*.txt");
							if (fileList.Length > 0)
							{
								return 1;
							}
						}
						// The PDF, WORD and ICHITARO folders are searched in turn with the same
						// name pattern and their own extensions.
						fileList = Directory.GetFiles(Path.Combine(sDir, "PDF", sCDKey), sCDKey + App.sKamokuCd + "*.pdf");
						if (fileList.Length > 0)
						{
							return 1;
						}
						if (App.sKamokuCd.Equals("V"))
						{
							fileList = Directory.GetFiles(Path.Combine(sDir, "PDF", sCDKey), sCDKey + "K*.pdf");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "PDF", sCDKey), sCDKey + "L*.pdf");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "PDF", sCDKey), sCDKey + "S*.pdf");
							if (fileList.Length > 0)
							{
								return 1;
							}
						}
						fileList = Directory.GetFiles(Path.Combine(sDir, "WORD", sCDKey), sCDKey + App.sKamokuCd + "*.doc");
						if (fileList.Length > 0)
						{
							return 1;
						}
						if (App.sKamokuCd.Equals("V"))
						{
							fileList = Directory.GetFiles(Path.Combine(sDir, "WORD", sCDKey), sCDKey + "K*.doc");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "WORD", sCDKey), sCDKey + "L*.doc");
							if (fileList.Length > 0)
							{
								return 1;
							}
							fileList = Directory.GetFiles(Path.Combine(sDir, "WORD", sCDKey), sCDKey + "S*.doc");
							if (fileList.Length > 0)
							{
								return 1;
							}
						}
						fileList = Directory.GetFiles(Path.Combine(sDir, "ICHITARO", sCDKey), sCDKey + App.sKamokuCd + "*.jtd");
						if (fileList.Length > 0)
						{
							return 1;
						}
						else
						{
							if (App.sKamokuCd.Equals("V"))
							{
								fileList = Directory.GetFiles(Path.Combine(sDir, "ICHITARO", sCDKey), sCDKey + "K*.jtd");
								if (fileList.Length > 0)
								{
									return 1;
								}
								fileList = Directory.GetFiles(Path.Combine(sDir, "ICHITARO", sCDKey), sCDKey + "L*.jtd");
								if (fileList.Length > 0)
								{
									return 1;
								}
								fileList = Directory.GetFiles(Path.Combine(sDir, "ICHITARO", sCDKey), sCDKey + "S*.jtd");
								if (fileList.Length > 0)
								{
									return 1;
								}
							}
						}
					}
				}
			}
			catch
			{
				// Any exception, such as a missing key, a non-numeric year or a missing folder, is
				// reported as no data.
				nRet = 0;
			}
			return nRet;
		}

		/// <summary>
		/// ファイルをHDDにコピーする
		/// </summary>
		private bool CopyToHD()
		{
			// Returns true only when SHFileOperation returns 0.
			int nRet = 0;
			string sPath = "";
			bBusy = true;
			// Builds a drive root from the drive letter, so "D" becomes "D:\".
			sPath = App.sDrive + Path.VolumeSeparatorChar + Path.DirectorySeparatorChar;
			if (int.Parse(App.sNendo) < 2006 && App.nCDVer == 2)
			{
				// For example, old Ver2 discs nest under "Lanrimex2005B\TestDoc_B" for year 2005,
				// subject B. Other discs use "TestDoc_B" at the root.
				sPath = Path.Combine(sPath, "Lanrimex" + App.sNendo + App.sKamokuCd, "TestDoc_" + App.sKamokuCd);
			}
			else
			{
				sPath = Path.Combine(sPath, "TestDoc_" + App.sKamokuCd);
			}
			sSrcDir = "";
			// Each selected format folder ends with one null character; the order here is the
			// order the shell receives them.
			if (App.bIchitaro) sSrcDir = sSrcDir + Path.Combine(sPath, "Ichitaro") + '\0';
			if (App.bWord) sSrcDir = sSrcDir + Path.Combine(sPath, "Word") + '\0';
			if (App.bPDF) sSrcDir = sSrcDir + Path.Combine(sPath, "PDF") + '\0';
			if (App.bTIF) sSrcDir = sSrcDir + Path.Combine(sPath, "TIF") + '\0';
			if (App.bTXT) sSrcDir = sSrcDir + Path.Combine(sPath, "TXT") + '\0';
			if (App.bTXT0) sSrcDir = sSrcDir + Path.Combine(sPath, "TXT0") + '\0';
			if (App.bVOICE) sSrcDir = sSrcDir + Path.Combine(sPath, "VOICE") + '\0';
			// The second null character ends the list, as SHFileOperation requires for pFrom.
			sSrcDir = sSrcDir + '\0';
			sDstDir = App.sDstPath + "\0\0";
			// FOF_NOCONFIRMMKDIR lets the shell create missing destination folders without asking,
			// and the shell still shows its own progress window.
			SHFILEOPSTRUCT param = new SHFILEOPSTRUCT
			{
				hwnd = new System.Windows.Interop.WindowInteropHelper(this).Handle,
				wFunc = FileFuncFlags.FO_COPY,
				pFrom = sSrcDir,
				pTo = sDstDir,
				fFlags = FILEOP_FLAGS.FOF_ALLOWUNDO | FILEOP_FLAGS.FOF_NOCONFIRMMKDIR,
				fAnyOperationsAborted = true,
				hNameMappings = System.IntPtr.Zero,
				lpszProgressTitle = null
			};
			// The call blocks until the shell finishes or the user cancels; the hwnd makes this
			// window the owner of any shell dialogs.
			nRet = SHFileOperation(ref param);

			bBusy = false;

			return (nRet == 0);
		}

		/// <summary>
		/// ユーザー領域に保存されているデータを移動する
		/// </summary>
		private void btnMoveClick()
		{
			int nIndex;
			bool bRet = false;
			long lFreeSpace = 0;
			if (bBusy) return;

			// Each pass moves one data set; the loop repeats while the user answers Yes to moving
			// another.
			do
			{
				// Step index: 0 chooses stored data, 1 chooses the destination, 2 checks the
				// drive, 3 confirms, and -1 leaves to move.
				nIndex = 0;
				do
				{
					if (nIndex == 0)
					{
						MoveSelectDataWindow selDataDlg = new MoveSelectDataWindow(); 
						// With nothing to list the window has warned and closed itself, and reads as a cancel.
						if (selDataDlg.lstStoredData.Items.Count > 0)
						{
							selDataDlg.Owner = this;
							selDataDlg.ShowDialog();
						}
						if (selDataDlg.IsCancel) return;
						nIndex += 1;
					}
					if (nIndex == 1)
					{
						MoveSelectDirWindow selDirDlg = new MoveSelectDirWindow();
						selDirDlg.Owner = this;
						selDirDlg.ShowDialog();
						if (selDirDlg.IsCancel)
						{
							nIndex -= 1;
							continue;
						}
						nIndex += 1;
					}
					if (nIndex == 2)
					{
						// Space is checked only when source and destination start with different
						// drive letters, compared without case, so "c:\a" to "C:\b" skips the
						// check.
						if (App.sSrcPath.Substring(0, 1).Equals(App.sDstPath.Substring(0, 1), StringComparison.OrdinalIgnoreCase) == false)
						{
							bBusy = true;
							DriveInfo driveInfo = new DriveInfo(App.sDstPath.Substring(0, 1));
							bRet = driveInfo.IsReady;
							if (bRet)
							{
								lFreeSpace = driveInfo.AvailableFreeSpace;
							}
							bBusy = false;
							if (bRet == false)
							{
								MessageBox.Show("移動先フォルダにアクセスできません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
								nIndex -= 1;
								continue;
							}
							if (lFreeSpace <= App.lDataSize)
							{
								MessageBox.Show("移動先フォルダの空き容量が足りません。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
								nIndex -= 1;
								continue;
							}
						}

						nIndex += 1;
					}
					if (nIndex == 3)
					{
						// No goes back to the folder choice; Yes ends the step loop.
						if (MessageBoxResult.No == MessageBox.Show("移動を開始しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
						{
							nIndex = 1;
						}
						else
						{
							nIndex = -1;
						}
					}
				} while (nIndex >= 0);

				// MoveToHD also returns true when the source holds none of the known folders, and
				// the registry is then updated all the same.
				if (MoveToHD())
				{
					try
					{
						// Only the data folder is rewritten on a move; CopyStatus and the current
						// user's Select value keep their values.
						using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
						{
							using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.ReadWriteSubTree))
							{
								regKey.SetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), App.sDstPath);
							}
						}
						if (App.sKamokuCdName.Equals("Earth"))
						{
							using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
							{
								using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\General", RegistryKeyPermissionCheck.ReadWriteSubTree))
								{
									regKey.SetValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"), App.sDstPath);
								}
							}
						}
					}
					catch
					{
						MessageBox.Show("レジストリに登録できませんでした。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
						break;
					}
					MessageBox.Show("移動を完了しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Asterisk);
				}
				else
				{
					MessageBox.Show("移動を中断しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
					// A failed move or registry update ends the method without asking about
					// further data.
					break;
				}
			} while (MessageBoxResult.Yes == MessageBox.Show("別のデータを移動しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question));
		}

		/// <summary>
		/// ユーザー領域に保存されているデータをHDに移動する
		/// </summary>
		private bool MoveToHD()
		{
			string sPath;
			int nRet;
			bool bFind = false;
			bBusy = true;
			// Takes the source from App.sSrcPath, set by the data selection window, rather than
			// from a disc.
			sPath = App.sSrcPath;
			sSrcDir = "";
			// Only subfolders that exist are added, so the list matches what is actually on disk.
			if (Directory.Exists(Path.Combine(sPath, "Ichitaro")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "Ichitaro") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "Word")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "Word") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "PDF")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "PDF") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TIF")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TIF") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TXT")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TXT") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TXT0")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TXT0") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "VOICE")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "VOICE") + '\0';
				bFind = true;
			}
			// With nothing to move, bBusy is cleared and the method reports success.
			if (bFind == false)
			{
				bBusy = false;
				return true;
			}

			// Ends the double-null-terminated list for pFrom.
			sSrcDir = sSrcDir + '\0';
			sDstDir = App.sDstPath + "\0\0";
			SHFILEOPSTRUCT param = new SHFILEOPSTRUCT
			{
				hwnd = new System.Windows.Interop.WindowInteropHelper(this).Handle,
				wFunc = FileFuncFlags.FO_MOVE,
				pFrom = sSrcDir,
				pTo = sDstDir,
				fFlags = FILEOP_FLAGS.FOF_ALLOWUNDO | FILEOP_FLAGS.FOF_NOCONFIRMMKDIR,
				fAnyOperationsAborted = true,
				hNameMappings = System.IntPtr.Zero,
				lpszProgressTitle = null
			};
			// FO_MOVE moves the folders into App.sDstPath with the same flags as the copy.
			nRet = SHFileOperation(ref param);
			if (nRet == 0)
			{
				// Directory.Delete without recursion removes the source folder only when it is
				// empty, and it throws otherwise.
				Directory.Delete(App.sSrcPath);
			}

			bBusy = false;

			return (nRet == 0);
		}

		/// <summary>
		/// ハードディスクからデータを削除する
		/// </summary>
		private void btnDeleteClick()
		{
			// Deleting has only two steps: choose the data, then confirm.
			if (bBusy) return;
			do
			{
				int nIndex = 0;
				do
				{
					if (nIndex == 0)
					{
						DeleteSelectDataWindow selDataDlg = new DeleteSelectDataWindow();
						// With nothing to list the window has warned and closed itself, and reads as a cancel.
						if (selDataDlg.lstStoredData.Items.Count > 0)
						{
							selDataDlg.Owner = this;
							selDataDlg.ShowDialog();
						}
						if (selDataDlg.IsCancel) return;
						nIndex += 1;
					}
					if (nIndex == 1)
					{
						// No returns to the data choice; Yes leaves the step loop to delete.
						if (MessageBoxResult.No == MessageBox.Show("削除を開始しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question))
						{
							nIndex = 0;
						}
						else
						{
							nIndex = -1;
						}
					}
				} while (nIndex >= 0);

				// DeleteHD also returns true when no known subfolder exists, so the registry
				// values are cleared all the same.
				if (DeleteHD())
				{
					try
					{
						using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
						{
							using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.ReadWriteSubTree))
							{
								// DeleteValue throws when "DataDirYY" is absent, and the catch
								// reports that as a registry failure.
								regKey.DeleteValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"));
								if (int.Parse(App.sNendo) == App.iNendoMax)
								{
									// Resetting CopyStatus to "0" makes IsExistCopydata report the
									// latest year as not copied.
									regKey.SetValue("CopyStatus" + App.SearchYearEnd.ToString("D2"), "0");
								}
							}
						}
						using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32))
						{
							using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\" + App.sKamokuCdName, RegistryKeyPermissionCheck.ReadWriteSubTree))
							{
								// The current user's "SelectYY" is set to "false", the opposite of
								// the value written after a copy.
								regKey.SetValue("Select" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "false");
							}
						}
						// Earth clears the matching values under "General" as well, as the copy
						// wrote them there too.
						if (App.sKamokuCdName.Equals("Earth"))
						{
							using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
							{
								using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\General", RegistryKeyPermissionCheck.ReadWriteSubTree))
								{
									regKey.DeleteValue("DataDir" + (int.Parse(App.sNendo) - 2000).ToString("D2"));
									if (int.Parse(App.sNendo) == App.iNendoMax)
									{
										regKey.SetValue("CopyStatus" + App.SearchYearEnd.ToString("D2"), "0");
									}
								}
							}
							using (var regKey2 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32))
							{
								using (var regKey = regKey2.OpenSubKey(@"SOFTWARE\LANRILOR\Lanrimex20" + App.SearchYearEnd.ToString("D2") + @"\General", RegistryKeyPermissionCheck.ReadWriteSubTree))
								{
									regKey.SetValue("Select" + (int.Parse(App.sNendo) - 2000).ToString("D2"), "false");
								}
							}
						}
					}
					catch
					{
						MessageBox.Show("レジストリを削除できませんでした。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
						break;
					}
					MessageBox.Show("削除を完了しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Asterisk);
				}
				else
				{
					MessageBox.Show("削除を中断しました。", "Xamコピーツール", MessageBoxButton.OK, MessageBoxImage.Warning);
					break;
				}
			} while (MessageBoxResult.Yes == MessageBox.Show("別のデータを削除しますか？", "Xamコピーツール", MessageBoxButton.YesNo, MessageBoxImage.Question));
		}

		/// <summary>
		/// ハードディスクに存在するデータを削除
		/// </summary>
		private bool DeleteHD()
		{
			string sPath;
			int nRet;
			bool bFind = false;
			bBusy = true;
			sPath = App.sSrcPath;
			// Builds the same list of existing subfolders as MoveToHD, here for deletion.
			sSrcDir = "";
			if (Directory.Exists(Path.Combine(sPath, "Ichitaro")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "Ichitaro") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "Word")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "Word") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "PDF")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "PDF") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TIF")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TIF") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TXT")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TXT") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "TXT0")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "TXT0") + '\0';
				bFind = true;
			}
			if (Directory.Exists(Path.Combine(sPath, "VOICE")))
			{
				sSrcDir = sSrcDir + Path.Combine(sPath, "VOICE") + '\0';
				bFind = true;
			}
			// With nothing to delete, bBusy is cleared and success is returned.
			if (bFind == false)
			{
				bBusy = false;
				return true;
			}

			sSrcDir = sSrcDir + '\0';
			sDstDir = App.sDstPath + "\0\0";
			// Without FOF_ALLOWUNDO the delete does not go to the Recycle Bin, and
			// FOF_NOCONFIRMATION keeps the shell from asking again.
			SHFILEOPSTRUCT param = new SHFILEOPSTRUCT
			{
				hwnd = new System.Windows.Interop.WindowInteropHelper(this).Handle,
				wFunc = FileFuncFlags.FO_DELETE,
				pFrom = sSrcDir,
				pTo = null,
				fFlags = FILEOP_FLAGS.FOF_NOCONFIRMATION,
				fAnyOperationsAborted = true,
				hNameMappings = System.IntPtr.Zero,
				lpszProgressTitle = null
			};
			nRet = SHFileOperation(ref param);
			// The shell writes fAnyOperationsAborted back through the ref parameter; when it is
			// true, nRet is set to 1 so the method returns false.
			if (param.fAnyOperationsAborted)
			{
				nRet = 1;
			}
			else
			{
				if (nRet == 0)
				{
					// The now-empty source folder is removed only when the shell deleted
					// everything without aborting.
					Directory.Delete(App.sSrcPath);
				}
			}

			bBusy = false;

			return (nRet == 0);
		}

		/// <summary>
		/// The Unicode entry point matches the CharSet of SHFILEOPSTRUCT, so the path strings
		/// travel as UTF-16.
		/// </summary>
		[DllImport("shell32.dll", CharSet = CharSet.Unicode)]
		private static extern int SHFileOperation(ref SHFILEOPSTRUCT lpFileOp);

		/// <summary>
		/// Bit flags for the fFlags field, declared as ushort to match the 16-bit field of the
		/// native structure.
		/// </summary>
		[Flags]
		public enum FILEOP_FLAGS : ushort
		{
			FOF_MULTIDESTFILES = 0x0001,
			FOF_CONFIRMMOUSE = 0x0002,
			FOF_SILENT = 0x0004, // don't create progress/report
			FOF_RENAMEONCOLLISION = 0x0008,
			FOF_NOCONFIRMATION = 0x0010, // Don't prompt the user.
			FOF_WANTMAPPINGHANDLE = 0x0020, // Fill in SHFILEOPSTRUCT.hNameMappings
			// Must be freed using SHFreeNameMappings
			FOF_ALLOWUNDO = 0x0040,
			FOF_FILESONLY = 0x0080, // on *.*, do only files
			FOF_SIMPLEPROGRESS = 0x0100, // means don't show names of files
			FOF_NOCONFIRMMKDIR = 0x0200, // don't confirm making any needed dirs
			FOF_NOERRORUI = 0x0400, // don't put up error UI
			FOF_NOCOPYSECURITYATTRIBS = 0x0800, // don't copy NT file Security Attributes
			FOF_NORECURSION = 0x1000, // don't recurse into directories.
			FOF_NO_CONNECTED_ELEMENTS = 0x2000, // don't operate on connected file elements.
			FOF_WANTNUKEWARNING = 0x4000, // during delete operation, warn if nuking instead of recycling (partially overrides FOF_NOCONFIRMATION)
			FOF_NORECURSEREPARSE = 0x8000, // treat reparse points as objects, not containers
		}

		/// <summary>
		/// Operation codes for the wFunc field; this window uses only move, copy and delete.
		/// </summary>
		public enum FileFuncFlags : uint
		{
			FO_MOVE = 0x0001,
			FO_COPY = 0x0002,
			FO_DELETE = 0x0003,
			FO_RENAME = 0x0004,
		}

		/// <summary>
		/// Sequential layout follows the field order of the native structure. Marshalling each path
		/// as LPWStr copies the whole .NET string, so its embedded null separators reach the shell.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		private struct SHFILEOPSTRUCT
		{
			public IntPtr hwnd;
			public FileFuncFlags wFunc;
			[MarshalAs(UnmanagedType.LPWStr)]
			public string pFrom;
			[MarshalAs(UnmanagedType.LPWStr)]
			public string pTo;
			public FILEOP_FLAGS fFlags;
			/// <summary>
			/// Marshalled as a four-byte Win32 BOOL, and written back by the shell when the user
			/// cancels.
			/// </summary>
			[MarshalAs(UnmanagedType.Bool)]
			public bool fAnyOperationsAborted;
			public IntPtr hNameMappings;
			[MarshalAs(UnmanagedType.LPWStr)]
			public string lpszProgressTitle;
		}

		/// <summary>
		/// Reads one value from an ini file; the return value is the number of characters copied,
		/// not counting the terminating null.
		/// </summary>
		[DllImport("kernel32.dll")]
		private static extern int GetPrivateProfileString(string lpApplicationName, string lpKeyName, string lpDefault, StringBuilder lpReturnedstring, int nSize, string lpFileName);
		#endregion
	}
}
