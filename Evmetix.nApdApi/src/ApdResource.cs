/*
 * Base for the wrappers around native APD handles: it holds the handle, which is zero when there
 * is none, and a Parent link to the wrapper that produced this one.
 */
using System;



namespace Evmetix.nApdApi
{
    public abstract class ApdResource
    {
        protected IntPtr _resourceHandle;
        /// <summary>
        /// Holding the parent keeps it, and its handle, from being finalized while this child is
        /// reachable.
        /// </summary>
        protected ApdResource _parent;


        protected ApdResource()
        {
            _resourceHandle = IntPtr.Zero;
        }

        protected ApdResource(IntPtr handle)
        {
            _resourceHandle = handle;
        }

        internal IntPtr ResourceHandle
        {
            get
            {
                return _resourceHandle;
            }
        }

        public ApdResource Parent
        {
            get
            {
                return _parent;
            }
            internal set
            {
                _parent = value;
            }
        }
    }
}
