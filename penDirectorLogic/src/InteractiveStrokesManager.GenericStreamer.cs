using EvmetixGenericStreamer;

namespace penDirectorLogic
{
    public partial class InteractiveStrokesManager
    {
        /// <summary>
        /// Creates the generic streamer's pen manager, wires its events to the Handle* methods and
        /// starts it. StartGCStarter runs this on its own thread and retries when it hangs.
        /// </summary>
        private void StartGenericStreamer()
        {
            PenManagerClass gspm = new PenManagerClass();
            gspm.PenConnected += HandlePenConnected;
            gspm.PenDisconnected += HandlePenDisconnected;
            gspm.PenDown += HandlePenDown;
            gspm.PenUp += HandlePenUp;
            gspm.NewCoordinate += HandleNewCoordinate;
            gspm.StartPenManager();
            _gspm = gspm;
        }
    }
}
