namespace Evmetix.nApdApi
{
	/// <summary>
	/// Defines a common interface for all ojects that contain a penstrokes entity
	/// </summary>
	public interface ApdStrokesContianer
	{
		/// <summary>
		/// True if the corrsponding object hold a penstroke entity.
		/// </summary>
		bool HasPenStrokes
		{
			// Check this before reading Strokes, because Strokes is null whenever this is false.
			get;
		}
		/// <summary>
		/// NOT NULL if hasPenStroke is True otherwise Strokes is Null.
		/// </summary>
		PenStrokes Strokes
		{
			// This property is null when HasPenStrokes is false.
			get;
		}
	}
}
