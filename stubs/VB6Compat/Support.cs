// Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support (the VB6 compatibility library
// cannot be had here): only the members the project calls, worked out from the screen's DPI.
using System;
using System.Drawing;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public static class Support
    {
        const float TwipsPerInch = 1440f;

        public static float TwipsPerPixelX()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
                return TwipsPerInch / g.DpiX;
        }

        public static float TwipsPerPixelY()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
                return TwipsPerInch / g.DpiY;
        }
    }
}
