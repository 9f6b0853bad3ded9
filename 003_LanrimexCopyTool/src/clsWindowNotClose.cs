/*
 * Greys out the Close command in a window's system menu through two user32 calls, which also
 * disables its title-bar close button.
 */
using System;

namespace LanrimexCopyTool
{
    class clsWindowNotClose
    {
        private const uint SC_CLOSE = 0xF060;

        private const uint MF_BYCOMMAND = 0x00000000;
        private const uint MF_ENABLED = 0x00000000;
        private const uint MF_GRAYED = 0x00000001;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern IntPtr EnableMenuItem(IntPtr hMenu, uint uIDEnableItem, uint uEnable);

        /// <summary>
        /// ウィンドウの「閉じる」ボタンを無効化する
        /// </summary>
        /// <param name="source"> ウィンドウのソース</param>
        public void DisabledCloseButton(System.Windows.Interop.HwndSource source)
        {
            // システムメニューのハンドルを取得
            IntPtr hMenu = GetSystemMenu(source.Handle, false);

            // A zero handle means no system menu was obtained, and nothing is changed.
            if (hMenu != IntPtr.Zero)
            { //「閉じる」ボタンの無効化
                // With MF_BYCOMMAND being zero, SC_CLOSE is read as a command ID rather than a
                // menu position.
                EnableMenuItem(hMenu, SC_CLOSE, MF_GRAYED);
            }
        }
    }
}
