/*
 * Delegate type for callbacks that receive one pad file path string.
 */
namespace Evmetix.nApdApi
{
	public delegate void PadHandler(string padpath);
}
