// Stands in for the maker's Zaldaren.Environment (GetFolderPath) and
// Zaldaren.Runtime.InteropServices (user32/gdi32 wrappers): only the members the plug-ins call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Zaldaren
{
    public static class Environment
    {
        public static string GetFolderPath(System.Environment.SpecialFolder folder)
        {
            return System.Environment.GetFolderPath(folder);
        }
    }
}

namespace Zaldaren.Runtime.InteropServices
{
    public static class user32
    {
        // Keeps the loaded cursors alive: their handles are handed out and must stay valid.
        private static readonly List<Cursor> loaded = new List<Cursor>();

        /// <summary>Loads a .cur file and returns a cursor handle that System.Windows.Forms.Cursor accepts.</summary>
        public static IntPtr LoadCursorFromFile(string fileName)
        {
            using (var stream = new MemoryStream(File.ReadAllBytes(fileName)))
            {
                var cursor = new Cursor(stream);
                lock (loaded)
                {
                    loaded.Add(cursor);
                }
                return cursor.Handle;
            }
        }

        /// <summary>Queues the message to the window's procedure and returns without waiting.</summary>
        public static bool PostMessage(HandleRef hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            Control control = Control.FromHandle(hWnd.Handle);
            if (control == null || !control.IsHandleCreated)
            {
                return false;
            }
            control.BeginInvoke((MethodInvoker)delegate
            {
                Message m = Message.Create(hWnd.Handle, msg, wParam, lParam);
                control.WindowTarget.OnMessage(ref m);
            });
            return true;
        }
    }

    public static class gdi32
    {
        public static int LoWord(IntPtr value)
        {
            return (int)(value.ToInt64() & 0xFFFF);
        }

        public static int MakeLong(int low, int high)
        {
            return (low & 0xFFFF) | (high << 16);
        }
    }
}
