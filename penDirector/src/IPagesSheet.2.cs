/*
 * Owner of sheet pages, tracking modified state and the selected page.
 */
namespace penDirector
{
    public interface IPagesSheet
    {
        void SetModified();
        void SetNotModified();

        ISheetPage SelectedPage { get; }
    }
}
