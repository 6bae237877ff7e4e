/*
 * Supplies an extra user control for the pen settings layout.
 */
using System.Windows.Forms;

namespace penDirector
{
    public interface IPenSettingsLayout
    {
        UserControl GetAdditionalLayout();
    }
}
