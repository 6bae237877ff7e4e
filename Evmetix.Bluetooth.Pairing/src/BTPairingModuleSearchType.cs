namespace Evmetix.Bluetooth.Pairing
{
	public enum BTPairingModuleSearchType
	{
		PEN_ONLY = 1,
		ALL = 2,
		/// <summary>
		/// Every device in range, as ALL.
		/// </summary>
		BTPMST_IN_RANGE = ALL,

		//The values 4-64 correspond to the BT-pen-types and can be OR's to combine
		//Ex: To only search for LivePen 2 and LivePen 3C use 4|16
		LIVE_PEN_2 = 4,
		/// <summary>
		/// Pen types are powers of two, so they combine with OR; for example, 4|16 gives 20.
		/// </summary>
		LIVE_PEN_2T = 8,
		LIVE_PEN_3C = 16,
		LIVE_PEN_3D = 32,
		LIVE_PEN_1 = 64
	}
}
