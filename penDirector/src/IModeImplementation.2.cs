/*
 * Contract for a mode: it validates its data, builds jobs for a pen, and supplies its controls,
 * strings and language updates.
 */
using System.Windows.Forms;

using Evmetix.Live.PenAccess.Client;

using penDirectorLogic;

namespace penDirector
{
    public interface IModeImplementation
    {
        void LanguageChanged();
        void JobCompleted();

        bool CheckData();
        penDirectorJob[] CreateJob(IPen pen, IJobVisual jobVisual);

        void Clear();

        UserControl GetControls();

        string GetModeString();
        string GetModeInfo();

    }
}
