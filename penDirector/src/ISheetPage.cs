/*
 * A sheet page with a name and control, initialized against its owner, then verified, applied or
 * cancelled, and notified.
 */
using System.Windows.Forms;

namespace penDirector
{
    public interface ISheetPage
    {
        string GetName();
        UserControl GetLayoutControl();

        bool InitializeData(IPagesSheet pagesOwner);

        bool VerifyData();

        bool ApplyData();

        void Cancel();
        bool IsModified();
        void ActivePage(IPagesSheet pageSheet);

        object Notify(object sender, SheetPageNotifyArgs args);
    }
}
