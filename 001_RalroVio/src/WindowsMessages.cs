/*
 * Win32 window-message identifiers kept as integer constants so they can be compared with a
 * message number, for example in a WndProc override; only the listed messages are defined.
 */
namespace RalroVio
{
    public class WindowsMessages
    {
        public const int WM_ERASEBKGND = 0x14;
        public const int WM_PAINT = 0x0f;
        public const int WM_NC_PAINT = 0x85;
        public const int WM_PRINTCLIENT = 0x0318;
        public const int WM_CHAR = 0x102;
        public const int WM_MOUSEACTIVATE = 0x21;
        public const int WM_NCMOUSEMOVE = 0xa0;
        public const int WM_MOUSEMOVE = 0x200;
        public const int WM_HSCROLL = 0x114;
        public const int WM_VSCROLL = 0x115;
        public const int WM_MOUSEWHEEL = 0x20A;
    }
}
