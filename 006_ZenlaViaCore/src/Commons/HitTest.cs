/*
 * Names the window hit-test codes, with values that match the Win32 non-client hit-test constants.
 */
namespace ZenlaVia.Core.Commons
{
    public enum HitTest
    {
        HTERROR = -2,
        HTTRANSPARENT = -1,
        HTNOWHERE = 0,
        HTCLIENT = 1,
        HTCAPTION = 2,
        HTSYSMENU = 3,
        HTGROWBOX = 4,
        /// <summary>
        /// Several names share a value: HTSIZE and HTGROWBOX are both 4, HTREDUCE and HTZOOM equal
        /// the minimize and maximize buttons, and HTSIZEFIRST and HTSIZELAST equal HTLEFT and
        /// HTBOTTOMRIGHT. Enum.ToString may return either name for such a value, and a switch
        /// cannot list both as separate cases.
        /// </summary>
        HTSIZE = 4,
        HTMENU = 5,
        HTHSCROLL = 6,
        HTVSCROLL = 7,
        HTMINBUTTON = 8,
        HTMAXBUTTON = 9,
        HTLEFT = 10,
        HTRIGHT = 11,
        HTTOP = 12,
        HTTOPLEFT = 13,
        HTTOPRIGHT = 14,
        HTBOTTOM = 15,
        HTBOTTOMLEFT = 16,
        HTBOTTOMRIGHT = 17,
        HTBORDER = 18,
        HTREDUCE = 8,
        HTZOOM = 9,
        HTSIZEFIRST = 10,
        HTSIZELAST = 17,
        HTOBJECT = 19,
        HTCLOSE = 20,
        HTHELP = 21
    }
}
