/*
 * Declares pen-id callbacks for a pen being created or forgotten, a three-level transfer-speed
 * setting, and a hook for forgetting a pen.
 */
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
	public delegate void PenEmulatorPenCreatedDelegate(string penId);
	public delegate void PenEmulatorPenForgottenDelegate(string penId);

	public interface IPenTransferSpeed
	{
		void Set(PenTransferSpeed speed);
		PenTransferSpeed Get();
	}

	public enum PenTransferSpeed
	{
		Normal,
		Slow,
		VerySlow
	}

	/// <summary>
	/// Internal, so forgetting a pen is not part of the public API.
	/// </summary>
	internal interface IPenRemovable
	{
		void ForgetPen();
	}
}
