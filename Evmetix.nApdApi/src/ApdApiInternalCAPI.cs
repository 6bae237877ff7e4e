/*
 * Declares the native apdapi entry points as internal static externs, so the rest of the assembly
 * reaches native pen data only through opaque IntPtr handles. The chain starts at apdInitialize,
 * which turns a byte buffer into a pen-data handle. Getters then derive handles for pages, logical
 * books, page areas, strokes, attachments, bounds and page addresses from it, and each collection
 * is read with GetCount plus GetItem by uint index. Every entry point returns an int status code
 * and delivers its real results through out parameters or caller buffers.
 */
using System;
using System.Runtime.InteropServices;

namespace Evmetix.nApdApi
{
	/// <summary>
	/// Contain the Apd c function
	/// </summary>
	internal static class ApdApiInternalCAPI
	{
		private const string ApdDllName = "apdapi";


		/// <summary>
		/// No CallingConvention or CharSet is set on any import, so platform defaults apply, and
		/// the runtime adds the platform's library prefix or suffix when it looks for apdapi. pData
		/// is pinned and passed as a bare pointer, so dataLength alone tells native code how many
		/// bytes to read.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdInitialize([In, MarshalAs(UnmanagedType.LPArray)] byte[] pData, Int32 dataLength, out IntPtr /* _ApdPenData* */ penData);
		/// <summary>
		/// The page address is a handle, of the kind apdPageAddressCreate and
		/// apdGetMagicBoxPageAddress produce, not a string. The found page comes back as a handle
		/// in page.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetPage(IntPtr penData, IntPtr pageAddress, out IntPtr page);
		[DllImport("apdapi")]
		internal static extern int apdGetMagicBoxId(IntPtr penData, out Int32 id);
		[DllImport("apdapi")]
		internal static extern int apdGetMagicBoxPageAddress([In] IntPtr /*Apd_PenData**/ penData, out IntPtr pageAddress);
		/// <summary>
		/// No buffer length is passed, so the caller must size fullName for whatever native code
		/// writes. The same holds for the email, phone, software version, serial, protocol version
		/// and brand getters.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetFullName(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] fullName);
		[DllImport("apdapi")]
		internal static extern int apdGetEmailAddress(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] emailAddress);
		[DllImport("apdapi")]
		internal static extern  int apdGetMobilePhone(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] mobilePhone);
		/// <summary>
		/// Unlike the fixed-buffer getters, this one reports a size through dataSize, separately
		/// from the array's own length.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetStream(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] data, out UInt32 dataSize);
		/// <summary>
		/// UnmanagedType.I1 marshals the flag as a one-byte native bool instead of the four-byte
		/// default. Every bool out parameter in this class uses the same mapping.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdIsBookRequest(IntPtr penData, [MarshalAs(UnmanagedType.I1)] out bool isBookRequest);
		/// <summary>
		/// Returns a logical-books collection handle, which is read with apdLogicalBooksGetCount
		/// and apdLogicalBooksGetItem and released with apdLogicalBooksFreeHandle. The three
		/// filtered variants below return the same kind of handle.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetLogicalBooks(IntPtr penData, out IntPtr /*Apd_LogicalBooks* */ logicalBooks);
		[DllImport("apdapi")]
		internal static extern int apdGetLogicalBooksByAreaName(IntPtr penData, [In, MarshalAs(UnmanagedType.LPArray)] byte[] areaName, out IntPtr /*Apd_LogicalBooks* */ logicalBooks);
		/// <summary>
		/// Only a pointer to idArray's first element crosses the boundary, so arrayLen must match
		/// the number of ids supplied: three pidget ids need arrayLen 3.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetLogicalBooksByPidgetId(IntPtr penData, [In, MarshalAs(UnmanagedType.LPArray)] Int32[] idArray, [In] UInt32 arrayLen, out IntPtr /*Apd_LogicalBooks* */ logicalBooks);
		[DllImport("apdapi")]
		internal static extern int apdGetLogicalBooksByPidgetType(IntPtr penData, Int32 pidgetType, out IntPtr /*Apd_LogicalBooks* */ logicalBooks);
		/// <summary>
		/// Returns a pages collection handle, which is read through apdPagesGetCount and
		/// apdPagesGetItem; apdGetPages and apdGetRawPages return the same kind of handle.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetUndefinedPages(IntPtr penData, out IntPtr /*Apd_Pages**/ pages);
		[DllImport("apdapi")]
		internal static extern int apdGetPages(IntPtr penData, out IntPtr /*Apd_Pages**/ pages);
		[DllImport("apdapi")]
		internal static extern int apdGetPenSoftwareVersion(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] swVersion);
		[DllImport("apdapi")]
		internal static extern int apdGetPenSoftwareVersionNumber(IntPtr penData, out Int16 swVersion);
		[DllImport("apdapi")]
		internal static extern int apdGetPenSerial(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] penSerial);
		[DllImport("apdapi")]
		internal static extern int apdGetProtocolVersion(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] protocolVersion);
		[DllImport("apdapi")]
		internal static extern int apdGetPgcVersion(IntPtr penData, out Int16 pgcVersion);
		[DllImport("apdapi")]
		internal static extern int apdGetDassDiff(IntPtr penData, out Int64 dasDiff);
		[DllImport("apdapi")]
		internal static extern int apdGetSystemTime(IntPtr penData, out Int64 sysTime);
		[DllImport("apdapi")]
		internal static extern int apdGetPenBrand(IntPtr penData, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] penBrand);
		/// <summary>
		/// penManufacturerData is a raw pointer that the caller allocates and owns, not an array
		/// that the marshaller pins. The byte count comes back in size.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetManufacturerData(IntPtr penData, IntPtr penManufacturerData, out UInt32 size);
		[DllImport("apdapi")]
		internal static extern int apdMergePenData(IntPtr penData1, IntPtr penData2, out IntPtr /*Apd_PenData**/ newPenData);
		/// <summary>
		/// Each element is a page-address handle. pageAddressesNumber tells native code how many to
		/// read, so it must not exceed the array length.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdExtractPenData([In]IntPtr /*Apd_PenData**/ existingPgc, [In, MarshalAs(UnmanagedType.LPArray)] IntPtr[] pageAddressesToExtract, Int32 pageAddressesNumber, out IntPtr extractedPenData);
		/// <summary>
		/// Release functions take the handle as out, so native code receives the address of the
		/// caller's variable, not its value. Every FreeHandle entry below follows this pattern.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPenDataFreeHandle(out IntPtr penData);
		[DllImport("apdapi")]
		internal static extern int apdGetMacAddressAuthenticator(IntPtr penData, out UInt64 mac);
		/// <summary>
		/// Count and index are both UInt32, so items are addressed from 0 to count - 1, and a count
		/// of 0 leaves nothing to request. Pages, attachments, page areas and strokes follow the
		/// same pattern.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdLogicalBooksGetCount(IntPtr booksHandle, out UInt32 count);
		[DllImport("apdapi")]
		internal static extern int apdLogicalBooksGetItem(IntPtr booksHandle, UInt32 index, out IntPtr page);
		[DllImport("apdapi")]
		internal static extern int apdLogicalBooksFreeHandle(out IntPtr booksHandle);
		[DllImport("apdapi")]
		internal static extern int apdPagesGetCount(IntPtr pagesHandle, out UInt32 count);
		[DllImport("apdapi")]
		internal static extern int apdPagesGetItem(IntPtr pagesHandle, UInt32 index, out IntPtr page);
		[DllImport("apdapi")]
		internal static extern int apdPagesFreeHandle(out IntPtr pagesHandle);
		[DllImport("apdapi")]
		internal static extern int apdPageGetPageAddress(IntPtr page, out IntPtr pageAddress);
		[DllImport("apdapi")]
		internal static extern Int32 apdPageGetPageAreas(IntPtr page, out IntPtr /*Apd_PageAreas */ pageAreas);
		/// <summary>
		/// The area name travels as raw bytes with no string marshalling, so the caller chooses its
		/// encoding.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern Int32 apdPageGetPageArea(IntPtr page, [In, MarshalAs(UnmanagedType.LPArray)] byte[] pageAreaName, out IntPtr /*Apd_PageArea */ pageArea);
		[DllImport("apdapi")]
		internal static extern int apdPageHasPenStrokes(IntPtr page, [MarshalAs(UnmanagedType.I1)] out bool hasStrokes);
		[DllImport("apdapi")]
		internal static extern int apdPageGetPenStrokes(IntPtr page, out IntPtr penStrokes);
		/// <summary>
		/// The attribute name goes in as bytes, the value is placed in a caller-sized byte array,
		/// and its length comes back through attributeValueLength.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPageGetAttribute(IntPtr page, [In, MarshalAs(UnmanagedType.LPArray)] byte[] attributeName, [In, MarshalAs(UnmanagedType.LPArray)] byte[] attributeValue, out UInt32 attributeValueLength);
		[DllImport("apdapi")]
		internal static extern int apdPageHasPidget(IntPtr page, Int32 id, [MarshalAs(UnmanagedType.I1)] out bool hasPidget);
		[DllImport("apdapi")]
		internal static extern int apdPageHasAttribute(IntPtr page, [In, MarshalAs(UnmanagedType.LPArray)] byte[] attributeName, [MarshalAs(UnmanagedType.I1)] out bool hasAttribute);
		[DllImport("apdapi")]
		internal static extern int apdPageGetLayoutImage(IntPtr page, [In, MarshalAs(UnmanagedType.LPArray)] byte[] layoutImage, out UInt32 pathLength);
		[DllImport("apdapi")]
		internal static extern int apdPageIsChecked(IntPtr page, [In] Int32 id, [MarshalAs(UnmanagedType.I1)] out bool isChecked);
		[DllImport("apdapi")]
		internal static extern int apdPageGetBounds(IntPtr page, out IntPtr bounds);
		[DllImport("apdapi")]
		internal static extern int apdPageGetLogicalPages(IntPtr page, out IntPtr /*Apd_LogicalPages* */ pages);
		/// <summary>
		/// idArray has no MarshalAs, but an int array still passes as a pointer to its first
		/// element, so arrayLen must match exactly as in apdGetLogicalBooksByPidgetId.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPageGetLogicalPagesByPidgetId(IntPtr page, Int32[] idArray, [In] UInt32 arrayLen, out IntPtr /*Apd_LogicalPages* */ pages);
		[DllImport("apdapi")]
		internal static extern int apdPageGetLogicalPagesByAreaName(IntPtr page, [In, MarshalAs(UnmanagedType.LPArray)] byte[] areaName, out IntPtr /*Apd_LogicalPages* */ pages);
		[DllImport("apdapi")]
		internal static extern int apdPageGetLogicalPagesByPidgetType(IntPtr page, Int32 pidgetType, out IntPtr /*Apd_LogicalPages* */ pages);
		[DllImport("apdapi")]
		internal static extern int apdPageGetPageNumber(IntPtr page, out Int32 pageNumber);
		/// <summary>
		/// attributesList is a raw pointer passed by value, and the memory behind it belongs to the
		/// caller. The longest attribute length and the attribute count come back as out values.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPageGetAttributes(IntPtr page, [In, Out] IntPtr attributesList, out UInt32 attributeMaxLength, out UInt32 attributesCount);
		[DllImport("apdapi")]
		internal static extern int apdPageGetAttachments(IntPtr page, out IntPtr /*Apd_Attachments**/ attachments);
		[DllImport("apdapi")]
		internal static extern int apdPageFreeHandle(out IntPtr page);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentsGetCount(IntPtr attachmentsHandle, out UInt32 count);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentsGetItem(IntPtr attachmentsHandle, UInt32 index, out IntPtr /*Apd_Attachment**/ attachment);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentsFreeHandle(out IntPtr attachments);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentGetStartSecond(IntPtr attachment, out Int32 startSecond);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentGetStartMillisecond(IntPtr attachment, out Int32 startMillisecond);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentGetType(IntPtr attachment, out Int32 attachmentType);
		/// <summary>
		/// byteArray has no direction attribute, but byte arrays are blittable and pinned, so
		/// native writes still land in it; the size arrives in byteArraySize.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdAttachmentGetValue(IntPtr attachment, byte[] byteArray, out UInt32 byteArraySize);
		[DllImport("apdapi")]
		internal static extern int apdAttachmentFreeHandle(out IntPtr attachment);
		[DllImport("apdapi")]
		internal static extern int apdPageAreasGetCount(IntPtr pageAreasHandle, out UInt32 count);
		[DllImport("apdapi")]
		internal static extern int apdPageAreasGetItem(IntPtr pageAreasHandle, UInt32 index, out IntPtr pageArea);
		[DllImport("apdapi")]
		internal static extern int apdPageAreasFreeHandle(out IntPtr pageAreas);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetBounds(IntPtr pageArea, out IntPtr bounds);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetName(IntPtr pageArea, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] name, out UInt32 nameLength);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetType(IntPtr pageArea, out Int32 type);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetPidgetType(IntPtr pageArea, out Int32 pidgetType);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetPenStrokes(IntPtr pageArea, out IntPtr strokes);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetCroppedPenStrokes(IntPtr pageArea, out IntPtr strokes);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaHasPenStrokes(IntPtr pageArea, [MarshalAs(UnmanagedType.I1)] out bool hasPenStrokes);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetAttribute(IntPtr pageArea, [In, MarshalAs(UnmanagedType.LPArray)] byte[] attributeName, [In, MarshalAs(UnmanagedType.LPArray)] byte[] value, out UInt32 attributeValueLength);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaHasAttribute(IntPtr pageArea, [In, MarshalAs(UnmanagedType.LPArray)] byte[] attributeName, [MarshalAs(UnmanagedType.I1)] out bool hasAttribute);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaGetAttributes(IntPtr pageArea, [In, Out] IntPtr sAttributesList, out UInt32 attributeMaxLength, out UInt32 attributesCount);
		[DllImport("apdapi")]
		internal static extern int apdPageAreaFreeHandle(out IntPtr pageArea);
		/// <summary>
		/// bytesCount comes back as Int32 here, while apdPenStrokesSetStream takes the same count
		/// as input to say how many bytes of byteStream to read.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesGetStream(IntPtr strokes, [Out, MarshalAs(UnmanagedType.LPArray)] byte[] byteStream, out Int32 bytesCount);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesSetStream(IntPtr strokes, [In, MarshalAs(UnmanagedType.LPArray)] byte[] byteStream, [In]Int32 bytesCount);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesGetBounds(IntPtr strokes, out IntPtr bounds);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesGetItem(IntPtr strokes, UInt32 index, out IntPtr stroke);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesGetCount(IntPtr strokes, out UInt32 strokesCount);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokesFreeHandle(out IntPtr strokes);
		/// <summary>
		/// The X, Y, force and delta getters share one shape: a caller-sized array plus an out
		/// element count. Coordinates use float, and force and delta use Int32.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetX(IntPtr stroke, float[] xArray, out UInt32 arrayLen);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetY(IntPtr stroke, float[] yArray, out UInt32 arrayLen);
		/// <summary>
		/// ArraySubType I4 declares each element as a 4-byte integer, which matches Int32.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetForce(IntPtr stroke, [MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.I4)]Int32[] fArray, out UInt32 arrayLen);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetStartSecond(IntPtr stroke, out Int32 startSecond);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetStartMillisecond(IntPtr stroke, out Int32 startMillisecond);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetDuration(IntPtr stroke, out Int32 duration);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetColor(IntPtr stroke, out Int32 color);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeSetColor(IntPtr stroke, Int32 color);
		/// <summary>
		/// Line width crosses as a single byte, so only values from 0 to 255 are representable.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetLineWidth(IntPtr stroke, out byte lineWidth);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeSetLineWidth(IntPtr stroke, byte lineWidth);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetBounds(IntPtr stroke, out IntPtr bounds);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetDelta(IntPtr stroke, [MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.I4)] Int32[] deltaArray, out UInt32 arrayLen);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetSystemSecond(IntPtr stroke, out Int32 systemSecond);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeGetSystemMillisecond(IntPtr stroke, out Int32 systemMillisecond);
		[DllImport("apdapi")]
		internal static extern int apdPenStrokeFreeHandle(out IntPtr stroke);
		/// <summary>
		/// Each bounds accessor reads one Int32 edge or extent from a bounds handle. Bounds handles
		/// come from the page, page-area, stroke-collection and single-stroke GetBounds calls.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetTop(IntPtr bounds, out Int32 top);
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetLeft(IntPtr bounds, out Int32 left);
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetBottom(IntPtr bounds, out Int32 bottom);
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetRight(IntPtr bounds, out Int32 right); 
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetHeight(IntPtr bounds, out Int32 height);
		[DllImport("apdapi")]
		internal static extern int apdBoundsGetWidth(IntPtr bounds, out Int32 width);
		[DllImport("apdapi")]
		internal static extern int apdBoundsFreeHandle(out IntPtr bounds);
		/// <summary>
		/// Creates a page-address handle from its byte-encoded text form. The five Get/Set pairs
		/// below read or change the segment, shelf, book, page and instance on that handle.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPageAddressCreate([In, MarshalAs(UnmanagedType.LPArray)] byte[] stringPageAddress, out IntPtr pageAddress);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetSegment(IntPtr pageAddress, out Int32 segment);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressSetSegment(IntPtr pageAddress, Int32 segment);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetShelf(IntPtr pageAddress, out Int32 shelf);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressSetShelf(IntPtr pageAddress, Int32 shelf);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetBook(IntPtr pageAddress, out Int32 book);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressSetBook(IntPtr pageAddress, Int32 book);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetPage(IntPtr pageAddress, out Int32 page);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressSetPage(IntPtr pageAddress, Int32 page);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetInstance(IntPtr pageAddress, out Int32 instance);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressSetInstance(IntPtr pageAddress, Int32 instance);
		/// <summary>
		/// The text form is written into a caller-sized byte array, and no length is returned.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdPageAddressGetAsString(IntPtr pageAddress, [MarshalAs(UnmanagedType.LPArray)] byte[] stringPageAddress);
		[DllImport("apdapi")]
		internal static extern int apdPageAddressFreeHandle(out IntPtr pageAddress);
		/// <summary>
		/// The pad functions take no pen-data handle. Pads are loaded and unloaded by a
		/// byte-encoded file path.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdLoadPad([In, MarshalAs(UnmanagedType.LPArray)] byte[] padFilePath);

		/// <summary>
		/// padFilePathes is a raw pointer owned by the caller. padFilesMaxLength comes back as
		/// Int32 and padFilesCount as UInt32, unlike the attribute listings, which return both as
		/// UInt32.
		/// </summary>
		[DllImport("apdapi")]
		internal static extern int apdGetLoadedPadFiles([In]IntPtr padFilePathes, out Int32 padFilesMaxLength, out UInt32 padFilesCount);
		[DllImport("apdapi")]
		internal static extern int apdUnloadPad([In, MarshalAs(UnmanagedType.LPArray)] byte[] padFilePath);
		[DllImport("apdapi")]
		internal static extern int apdUnloadAllPads();
		[DllImport("apdapi")]
		internal static extern int apdGetRawPages(IntPtr penData, out IntPtr/*Apd_Pages**/ pages);
		[DllImport("apdapi")]
		internal static extern int apdPageGetRawPenStrokes(IntPtr page, out IntPtr penStrokes);
		/// <summary>
		/// ExactSpelling = true stops the runtime from probing for suffixed variants of the entry
		/// name. The version needs no handle, and its length comes back in length.
		/// </summary>
		[DllImport("apdapi", ExactSpelling = true)]
		internal static extern int apdGetApiVersion([Out, MarshalAs(UnmanagedType.LPArray)] byte[] apiVersion, out int length);

	}
}
