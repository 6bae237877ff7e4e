using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Evmetix.Live.InkConverter
{
  /// <summary>
  /// A null-terminated UTF-8 copy of a string in unmanaged memory, for the native calls;
  /// Ptr is IntPtr.Zero for a null string. Dispose frees the copy.
  /// </summary>
  internal sealed class Utf8String : IDisposable
  {
    private IntPtr _ptr;

    internal Utf8String(string value)
    {
      if (value == null)
        return;
      byte[] bytes = Encoding.UTF8.GetBytes(value);
      _ptr = Marshal.AllocHGlobal(bytes.Length + 1);
      Marshal.Copy(bytes, 0, _ptr, bytes.Length);
      Marshal.WriteByte(_ptr, bytes.Length, 0);
    }

    internal IntPtr Ptr
    {
      get { return _ptr; }
    }

    public void Dispose()
    {
      if (_ptr != IntPtr.Zero)
      {
        Marshal.FreeHGlobal(_ptr);
        _ptr = IntPtr.Zero;
      }
    }
  }
}
