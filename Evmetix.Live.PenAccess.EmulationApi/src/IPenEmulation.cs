/*
 * Declares what an emulated pen exposes: simulated connect and disconnect, loading strokes and
 * files, clearing strokes, sending raw notification bytes and reporting its pen type.
 */
namespace Evmetix.Live.PenAccess.EmulationApi
{
	using Evmetix.Live.PenAccess.Client;
	using Evmetix.Live.PenAccess.Common;

	public interface IPenEmulation
	{
		string GetId();
		void SimulateConnect();
		void SimulateDisconnect();
		bool Connected();
		void SetStrokes(PenData[] data);
		void AddFile(string id, string path);
		void RemoveStrokes();
		void SendNotification(byte[] notificationData);

		PenType GetPenType();
	}
}
