/*
 * Builds InteractivePgc stroke objects from raw bytes, passing the inherited manager cast to
 * InteractiveStrokesManager and the logger.
 */
using Evmetix.LogInterface;


namespace penDirectorLogic
{
    public class InteractiveStrokesFactory : LocalStrokesFactory
    {

        public InteractiveStrokesFactory(ILogger logger)
            : base(logger)
        {
        }

        public override LocalStrokes Create(byte[] data)
        {
            return new InteractivePgc(_manager as InteractiveStrokesManager,  _logger, data);
        }
    }
}
