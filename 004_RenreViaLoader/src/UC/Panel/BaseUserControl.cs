/*
 * Empty common base for the loader's panels; it adds nothing to UserControl.
 */
using System.Windows.Controls;

namespace RenreViaLoader.UC.Panel
{
    public class BaseUserControl : UserControl
    {
    }
}
