using Evmetix.Live.PenAccess.Client;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Loads the authentication key chosen in penKeyLoader (its PUK code from the key store,
    /// found by the prototype certificate's domain and the key name) into the pen, through
    /// penDirectorLogic's LoadAuthenticatorJob.
    /// </summary>
    internal class JobLoadPrototypeAuth : LoadAuthenticatorJob
    {
        public JobLoadPrototypeAuth(IPen pen, PrototypeCertificate certificate, string authKeyName, IJobVisual jobVisual)
            : base(pen, null, AuthenticationKeyStore.Load().GetAuthenticator(certificate.domainName, authKeyName), jobVisual)
        {
        }
    }
}
