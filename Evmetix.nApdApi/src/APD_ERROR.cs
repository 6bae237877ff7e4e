namespace Evmetix.nApdApi
{
	using System.Runtime.InteropServices;
	using System.ComponentModel;

	/// <summary>
	/// Error codes from APD API interface.
	/// </summary>
	public enum APD_ERROR
	{
		/// <summary>
		/// No error. Function call succeeded.
		/// </summary>
		[Description("No error. Function call succeeded.")]
		APD_API_OK = 0,
		/// <summary>
		/// The same code as APD_API_OK.
		/// </summary>
		APD_SUCCESS = APD_API_OK,
		/// <summary>
		/// Function call failed.
		/// </summary>
		[Description("Function call failed.")]
		APD_API_FAIL,
		/// <summary>
		/// the parameter value is out of bounds or in wrong format.
		/// </summary>
		[Description("The parameter value is out of bounds or in wrong format.")]
		APD_API_INVALIDPARAMETER,
		/// <summary>
		/// The pad file was not loaded. It's returned when working with split and merge 
		/// functionality.
		/// </summary>
		[Description("The pad file was not loaded. It's returned when working with split and merge functionality.")]
		APD_API_MISSED_PAD,
		/// <summary>
		/// PGC file doesn't contain a property.
		/// </summary>
		[Description("pgc file doesn't contain a property. ")]
		APD_API_NO_SUCH_PROPERTY,
		/// <summary>
		/// PAD file that is beeng loaded has the same page addresses as PAD 
		/// file that is already loaded.
		/// </summary>
		[Description("PAD file that is beeng loaded has the same page addresses as PAD file that is already loaded.")]
		APD_API_DUPLICATE_PAGE_ADDRESS_IN_PAD,
		/// <summary>
		/// It is returned by apdLoadPad in case PAD file doesn't exist.
		/// </summary>
		[Description("It is returned by apdLoadPad in case PAD file doesn't exist.")]
		APD_API_FILE_NOT_EXIST,
		/// <summary>
		/// It is returned by apdUnloadPad, apdUloadAllPads in case PAD file is used 
		/// by any penData object, this error code can also be returned in case caller 
		/// wants to load (apdLoadPad) an updated version of an already loaded pad file
		/// when old version is in use by any penData object.
		/// </summary>
		[Description("It is returned by apdUnloadPad, apdUloadAllPads in case PAD file is used by any penData object, this error code can also be returned in case caller wants to load (apdLoadPad) an updated version of an already loaded pad file when old version is in use by any penData object.")]
		APD_API_PAD_FILE_IN_USE,
		/// <summary>
		/// Area has no position in page.
		/// </summary>
		[Description("Area has no position in page.")] 
		APD_API_AREA_HAS_NO_POSITION,
		/// <summary>
		/// Area name is not unique in page.
		/// </summary>
		[Description(" Area name is not unique in page.")]
		APD_API_DUPLICATE_AREA_NAME,
		/// <summary>
		/// Area position cannot be mapped.
		/// </summary>
		[Description("Area position cannot be mapped.")]
		APD_API_AREA_CANNOT_BE_MAPPED,
		/// <summary>
		/// pgc file is corrupted.
		/// </summary>
		[Description("Pgc file is corrupted.")]
		APD_API_BAD_DATA_FORMAT,
		/// <summary>
		/// It is returned by apdGetPage in case page with specified exist didn't exist.
		/// </summary>
		[Description(" No such page.")]
		APD_API_NO_SUCH_PAGE,
		/// <summary>
		/// It is returned by apdMergePenData if you merge pgc with different pen ids.
		/// </summary>
		[Description("It is returned by apdMergePenData if you merge pgc with different pen ids.")]
		APD_API_PEN_ID_MISMATCH,
		/// <summary>
		/// In rare situation internal c++ code returns undefined error. Could be an invalid memory access or other undefined situation.
		/// </summary>
		[Description("An undefined error occurred.")]
		APD_API_UNDEFINED_ERROR
	};
}
