/*
 * Delegate type for a callback with no arguments and no result.
 */
namespace penDirector
{
    public delegate void InitSucceeded();
}
