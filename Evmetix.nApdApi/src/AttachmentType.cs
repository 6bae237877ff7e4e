namespace Evmetix.nApdApi
{
	/// <summary>
	/// Each numeric value must stay the same as the integer returned by apdAttachmentGetType.
	/// </summary>
	public enum AttachmentType
	{
		/// <summary>
		/// When the user scans a barcode.
		/// Has string value of barcode.
		/// </summary>
		ATTACHMENT_BARCODE = 1,


		/// <summary>
		/// This type marks a push timestamp attachment.
		/// </summary>
		ATTACHMENT_PUSHTIMESTAMP = 2
	}
}
