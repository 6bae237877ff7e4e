using System;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Util;
using System.Security.Cryptography;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// Provides a job for authenticator installation
    /// </summary>
    public class LoadAuthenticatorJob : ClearCertificateJob
    {
        private byte[] _oldAuthenticator;
        private byte[] _newAuthenticator;

        /// <summary>
        /// The main constructor
        /// </summary>
        /// <param name="pen">Pen where the authenticator will be programmed</param>
        /// <param name="oldAuthenticator">Old authenticator for updating newer DU140 pen firmware</param>
        /// <param name="newAuthenticator">New authenticator installed to the pen certified for newer DU140 firmware</param>
        /// <param name="visualisator">The visualisation component providing job-done event (obligatory)</param>
        public LoadAuthenticatorJob(IPen pen, byte[] oldAuthenticator, byte[] newAuthenticator, IJobVisual visualisator)
            : base(pen, visualisator)
        {
            _oldAuthenticator = oldAuthenticator;
            _newAuthenticator = newAuthenticator;
            // Null arrays become empty arrays so InstallCertificateAuthenticator never receives
            // null.
            if (_oldAuthenticator == null)
            {
                _oldAuthenticator = new byte[0];
            }
            if (_newAuthenticator == null)
            {
                _newAuthenticator = new byte[0];
            }
        }

        internal override void DoWork()
        {
            try
            {
                _report.Common.Status = StatusType.SUCCESS;
                _report.Common.PenId = Utils.GetPenIdPlusPenOwner(_pen);
                _report.Common.Connection = Utils.GetPenConnectionType(_pen);
                _report.Event = EventTypes.INSTALL_AUTHENTIFICATOR;

                // The existing certificate is cleared first. If that throws, the authenticator is
                // not installed and the job reports FAILED.
                ClearCertigicateStuff();
                IPenEncryption enc = _pen as IPenEncryption;
                if (enc != null)
                {
                    enc.InstallCertificateAuthenticator(_oldAuthenticator, _newAuthenticator);    
                }
            }
            catch (Exception e)
            {
                _report.Common.Status = StatusType.FAILED;
                _logger.error("Failed to install new authenticator", e);
            }

        }

        public override int CompareTo(object obj)
        {
            LoadAuthenticatorJob job = obj as LoadAuthenticatorJob;
            // Arrays compare by reference, so equal contents in different arrays do not match. Two
            // jobs built with null authenticators never compare equal, because each gets its own
            // empty array.
            if ((job == null) || (job._pen != this._pen) || (job._newAuthenticator != this._newAuthenticator) || (job._oldAuthenticator != this._oldAuthenticator))
            {
                return -1;
            }

            return 0;
        }
    }
}
