/*
 * Signatures for callbacks about pens connecting, disconnecting, being removed, changing state and
 * sending notifications, and about the radio going up or down. Handlers named for the pen receive
 * the IPen object, while the others receive only the pen's serial string.
 */
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

namespace penDirectorLogic
{
	public delegate void MalfunctionedPenConnectedHandler(IPen pen);

	/// <summary>
	/// Only this delegate is internal, so code outside the assembly cannot use it.
	/// </summary>
	internal delegate void NewJob();

	public delegate void PenConnectHandler(IPen pen);

	public delegate void PenConnectedDelegate(string penSerial, ISInfo penInfo, bool addedToList);

	public delegate void PenDisconnectHandler(IPen pen);

	public delegate void PenDisconnectedDelegate(string penSerial);

	public delegate void PenNotificationHandler(IPen pen, NotifyType type, string data);

	public delegate void PenRemovedDelegate(string penSerial);

	public delegate void PenStateChangedDelegate(string penSerial);

	public delegate void RadioDownDelegate();

	public delegate void RadioUpDelegate();

	public delegate void StartNewSynchronizationDelegate(string penSerial);

	public delegate void StatusHandler(string name);
}
