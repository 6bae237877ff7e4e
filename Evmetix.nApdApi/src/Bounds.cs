/*
 * Internal wrapper over a native bounds handle. Each coordinate getter makes one native call and
 * throws on any failure status; nothing is cached, so each read goes to the native object.
 * Rectangle combines four of these values, and the finalizer frees the handle whatever the Parent
 * is.
 */
using System;
using System.Drawing;

namespace Evmetix.nApdApi
{
    class Bounds : ApdResource
    {
        internal Bounds(IntPtr handle) : base(handle)
        {}

        internal int Top
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetTop(_resourceHandle, out val));
                return val;
            }
        }

        internal int Left
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetLeft(_resourceHandle, out val));
                return val;
            }
        }
        internal int Bottom
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetBottom(_resourceHandle, out val));
                return val;
            }
        }

        internal int Right
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetRight(_resourceHandle, out val));
                return val;
            }
        }
        internal int Height
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetHeight(_resourceHandle, out val));
                return val;
            }
        }

        internal int Width
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdBoundsGetWidth(_resourceHandle, out val));
                return val;
            }
        }

        internal Rectangle Rectangle
        {
            get
            {
                // Builds the rectangle from Left, Top, Width and Height, which costs four native
                // calls per read; Right and Bottom are not used. For Left 10, Top 20, Width 100
                // and Height 50, the result covers x from 10 to 110 and y from 20 to 70.
                return new Rectangle(this.Left, this.Top, this.Width, this.Height);
            }
        }

        ~Bounds()
        { 
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdBoundsFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }
        

    }
}
