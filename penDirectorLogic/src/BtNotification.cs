using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// sends a notification to the IS about the canceled transaction
    /// </summary>
    class BtNotification : ISNotificationTask
    {
        public BtNotification(ILogger logger) : base(logger)
        {
        }

    }
}
