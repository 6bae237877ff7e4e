/*
 * Settings page base class that keeps the IPen it was created for and exposes it through Pen.
 */
using Evmetix.Live.PenAccess.Client;

namespace penDirector
{
    public abstract class PafPenSettingsInfo : PenSettingsInfo 
    {
        private IPen _pen;

        public PafPenSettingsInfo(PenSettingsTab tab, IPen pen) : base(tab)
        {
            _pen = pen;
        }

        public IPen Pen { get { return _pen; } }
    }
}
