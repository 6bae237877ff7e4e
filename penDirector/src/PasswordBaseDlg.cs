/*
 * A base for password dialogs. It holds the pen and pen type being worked on and the minimum
 * password length from settings. It closes itself with Cancel when that pen disconnects. The
 * disconnect subscription is made in the constructor and removed by Unsubscribe, which the handler
 * itself calls.
 */
using System.Windows.Forms;
using penDirectorLogic;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using PenManager = penDirectorLogic.PenManager;


namespace penDirector
{
    class PasswordBaseDlg : PersistentForm
    {
        protected int m_iPasswordSymbolsCheck;
        protected LanguageManager _localizationManager;
        protected IPenSecurity m_Pen;
        protected PenType m_Type;
        /// <summary>
        /// Kept so that the same delegate instance can be removed from PenManager.PenDisconnected.
        /// </summary>
        private PenDisconnectHandler DisconnectHandler;

        public PasswordBaseDlg()
        {
            // Clamped to 0..31; a setting of 40 becomes 31, and -2 becomes 0.
            m_iPasswordSymbolsCheck = (int)penDirectorSettings.Instance.GetProperty("PasswordLengthCheck");
            if (m_iPasswordSymbolsCheck >= 32)
            {
                m_iPasswordSymbolsCheck = 31;
            }
            if (m_iPasswordSymbolsCheck < 0)
            {
                m_iPasswordSymbolsCheck = 0;
            }

            DisconnectHandler = PenDisconnectedHandler;
            PenManager.PenDisconnected += DisconnectHandler;
        }

        ~PasswordBaseDlg()
        {
        }

        public void SetPen(IPenSecurity pen, PenType type)
        {
            m_Pen = pen;
            m_Type = type;
        }

        public virtual void DisableDataChange()
        {
        }

        public virtual void EnableDataChange()
        {
        }

        protected bool CheckPasswordLength(int currentLength)
        {
            // Zero turns the check off; with a limit of 8, a length of 7 fails and 8 passes.
            return ((m_iPasswordSymbolsCheck == 0) || (currentLength >= m_iPasswordSymbolsCheck));
        }

        protected void Unsubscribe()
        {
            if (DisconnectHandler != null)
            {
                PenManager.PenDisconnected -= DisconnectHandler;
                DisconnectHandler = null;
            }
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            // Invoke marshals to the UI thread. The pen is compared by reference, and setting
            // DialogResult closes a modal dialog.
            Invoke(new MethodInvoker(() =>
            {
                if (pen == m_Pen)
                {
                    Unsubscribe();
                    DialogResult = DialogResult.Cancel;
                }
            }));
        }
    }
}
