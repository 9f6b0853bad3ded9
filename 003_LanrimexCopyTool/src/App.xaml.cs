/*
 * Starts the WPF application as a single instance guarded by a machine-wide named mutex, and holds
 * the static state that the windows share. ScanDiskWindow fills the disc fields (label, drive,
 * year, subject codes and layout number), MoveSelectDirWindow reads them to build the registry
 * lookup and the destination path, and a program named in sRebootProcess is started after the
 * window loop ends. DoEvents lets long loops on the UI thread keep handling input.
 */
using System;
using System.Threading;
using System.Windows;

namespace LanrimexCopyTool
{
    /// <summary>
    /// App.xaml の相互作用ロジック
    /// </summary>
    public partial class App : Application
    {
        public const string AppTitle = "Xamコピーツール";

        private static Mutex mutexObject;

        public const int SearchYearBegin = 0;
        /// <summary>
        /// Two-digit year that caps the accepted disc years; formatted with D2 it gives "18" in the
        /// registry key name and in the install-mode labels and message.
        /// </summary>
        public const int SearchYearEnd = 18;
        public const int iNendoMax = 2018;

        public static string[] CommandLineArgs { get; private set; }

        /// <summary>
        /// When true, the disc scan accepts only the label held in sReqCDVolume and warns on any
        /// other disc.
        /// </summary>
        public static bool bIsLanrimexInstall = false;
        public static bool bAdminBiology = false;
        public static bool bAdminChemistry = false;
        public static bool bAdminEnglish = false;
        public static bool bAdminGeography = false;
        public static bool bAdminHistory = false;
        public static bool bAdminJapanese = false;
        public static bool bAdminMathematics = false;
        public static bool bAdminPhysics = false;
        public static bool bAdminciVics = false;
        public static bool bAdminWorldHistory = false;
        public static bool bAdminEarth = false;

        /// <summary>
        /// Path of a program that Main starts after the application exits; an empty string means
        /// none.
        /// </summary>
        public static string sRebootProcess = "";

        /// <summary>
        /// These disc fields are written together by the scan when a label is recognised, and the
        /// later dialogs read them.
        /// </summary>
        public static string sCDVolume = "";
        public static string sDrive = "";
        public static string sNendo = "";
        public static string sKamokuCd = "";
        public static string sKamokuCdSub = "";
        public static string sKamokuCdName = "";
        public static string sKamoku = "";
        /// <summary>
        /// Layout number 1 or 2, chosen by which label rule matched.
        /// </summary>
        public static int nCDVer = 0;
        public static string sReqCDVolume = "";

        public static bool bWord = false;
        public static bool bIchitaro = false;
        public static bool bPDF = false;
        public static bool bTXT = false;
        public static bool bTXT0 = false;
        public static bool bTIF = false;
        public static bool bVOICE = false;

        public static long lDataSize = 0;

        public static string sDstPath;

        public static string sSrcPath;

        void Application_Startup(object sender, StartupEventArgs e)
        {
            if (e.Args.Length == 0)
            {
                CommandLineArgs = new string[0];
            }
            else
            {
                CommandLineArgs = e.Args;
            }
        }

        [STAThread]
        public static void Main()
        {
            try
            {
                // The "Global\" prefix makes the name visible across all sessions, so a second
                // copy started by another user is also kept out; if the mutex cannot be created
                // the program quits silently.
                mutexObject = new Mutex(false, @"Global\" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Name);
            }
            catch
            {
                return;
            }
            // A zero timeout returns at once; false means another instance holds the mutex, so
            // this one only closes its handle and exits.
            if (mutexObject.WaitOne(0, false))
            {
                App app = new App();
                app.InitializeComponent();
                app.Run();
                // Runs after the window loop ends, while the mutex is still held, and before it is
                // released.
                if (!sRebootProcess.Equals(""))
                {
                    System.Diagnostics.Process.Start(sRebootProcess);
                }
                mutexObject.ReleaseMutex();
            }
            mutexObject.Close();
        }

        public static void DoEvents()
        {
            // A nested frame is pushed and ExitFrame is queued at Background priority, so input,
            // layout and rendering queued at higher priority all run before the frame ends and
            // this call returns.
            System.Windows.Threading.DispatcherFrame fr =
                new System.Windows.Threading.DispatcherFrame();
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(
                System.Windows.Threading.DispatcherPriority.Background,
                new System.Windows.Threading.DispatcherOperationCallback(ExitFrame), fr);
            System.Windows.Threading.Dispatcher.PushFrame(fr);
        }

        public static object ExitFrame(object f)
        {
            ((System.Windows.Threading.DispatcherFrame)f).Continue = false;
            return null;
        }
    }
}
