/*
 * Declares two structs, one untyped and one generic, each holding a single public Result field.
 */
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Client.Impl;
using System.Runtime.CompilerServices;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace penDirector
{
    struct StubTask
    {
        public object Result;
    }
    struct StubTask<T>
    {
        public T Result;

    }
}
