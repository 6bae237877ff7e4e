using Evmetix.LogInterface;
using System.Linq;

namespace penDirectorLogic
{
    /// <summary>
    /// Provides necessary data and reports for the notification mechanism
    /// </summary>
    /// <remarks>This notification task works with pattern pages and pens that generate interactive strokes.</remarks>
    internal class ISNotificationTask: NotificationTaskBase
    {
        protected PgcReader _pgcReader;

        /// <summary>
        /// Main constructor
        /// </summary>
        /// <param name="logger">Logger implementation</param>
        public ISNotificationTask(ILogger logger)
            : base(logger) { }

        /// <summary>
        /// Uses data processed by the streamer to complete the notification task
        /// </summary>
        public override void Complete()
        {
            // _pgcReader is set in ObtainData, so Complete must run after it or the reader is
            // null.
            _pgcReader.RemoveHandledAddresses(_handledPageAddressList);
        }

        /// <summary>
        /// Read data from the PgcReader structure
        /// </summary>
        /// <param name="objectToObtainDataFrom">PgcReader structure</param>
        public override byte[] ObtainData(object objectToObtainDataFrom)
        {
            // The reader is kept so that Complete removes exactly the page addresses this task
            // handled.
            _pgcReader = (PgcReader)objectToObtainDataFrom;
            _dataToHandle = _pgcReader.PgcData.RawData;
            return _dataToHandle;
        }
    }
}
