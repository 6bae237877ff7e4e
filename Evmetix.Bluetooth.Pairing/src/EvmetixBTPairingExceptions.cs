/*
 * Turns nonzero results from the native pairing library into exceptions. Each exception stores the
 * matching EvmetixBTPairingLibraryError as its HResult and carries an inner exception whose
 * message is that value's Description attribute text, or its name when it has none.
 */
using System;
using System.ComponentModel;
using System.Reflection;

namespace Evmetix.Bluetooth.Pairing
{
	public class EvmetixBTPairingExceptions : Exception
	{
		public EvmetixBTPairingExceptions(EvmetixBTPairingLibraryError errorCode)
			: base("An exception " + errorCode + " occurred during execution.", new Exception(GetDescription(errorCode)))
		{
			base.HResult = (int)errorCode;
		}

		public EvmetixBTPairingExceptions(EvmetixBTPairingLibraryError errorCode, string additionalInfo)
			: base("An exception " + errorCode + " occurred during execution." + additionalInfo, new Exception(GetDescription(errorCode)))
		{
			HResult = (int)errorCode;
		}

		public EvmetixBTPairingLibraryError ErrorCode
		{
			// Reads back the code stored in HResult by the constructors.
			get { return (EvmetixBTPairingLibraryError)HResult; }
		}

		internal static void RaiseIfNotSucceeded(int result)
		{
			// Zero means success, and any other value throws.
			if (result != 0)
				throw new EvmetixBTPairingExceptions(GetError(result));
		}

		internal static EvmetixBTPairingLibraryError GetError(int errorCode)
		{
			EvmetixBTPairingLibraryError ret = EvmetixBTPairingLibraryError.API_FAIL;
			try
			{
				// Enum.ToObject accepts values with no named member, so an unlisted code keeps its
				// number instead of becoming API_FAIL.
				ret = (EvmetixBTPairingLibraryError)Enum.ToObject(typeof(EvmetixBTPairingLibraryError), errorCode);
			}
			catch (Exception)
			{
				//Cant do much more
			}

			return ret;
		}

		internal static string GetDescription(Enum en)
		{
			Type type = en.GetType();

			// For an unnamed value, ToString gives digits, GetMember finds nothing, and those
			// digits are returned.
			MemberInfo[] memInfo = type.GetMember(en.ToString());

			if (memInfo != null && memInfo.Length > 0)
			{
				object[] attrs = memInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);

				if (attrs != null && attrs.Length > 0)
					return ((DescriptionAttribute)attrs[0]).Description;
			}

			return en.ToString();
		}
	}
}
