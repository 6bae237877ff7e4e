using System.Drawing;
using System.Windows.Forms;
using penDirector;
using static penDirector.penDirectorApp;
using penDirectorLogic;
using Evmetix.Live.PenAccess.Client;
using MelnoRel;

namespace penDirector
{
    //*********************************************************************
    //
    // Class: CertificateAuthPlusCert
    // 
    // Purpose: Certificate Auth and Certificate installation control
    // 
    //*********************************************************************
    class CertificateAuthPlusCert : IModeImplementation
    {
        CertificateAuth     _authCtrl;
        CertificateCert     _certCtrl;
        UserControl         _control;

        //*********************************************************************
        //
        // Constructor:	CertificateAuthPlusCert
        //
        // Description: Gets the control to be shown in the bottom panel and 
        //              creates a wrapper control for the auth and certificate controls.
        //
        //*********************************************************************
        public CertificateAuthPlusCert()
        {
            // Both sub-controls are created once here and kept for the life of this mode. Clear,
            // LanguageChanged and JobCompleted reach the same instances that are shown in the
            // wrapper.
            _authCtrl = new CertificateAuth();
            _certCtrl = new CertificateCert();
            
            // Move the cert control down so that the auth control is on top
            _certCtrl.Top += _authCtrl.GetControls().Size.Height;

            // Create wrapper control and add the other controls
            _control = new System.Windows.Forms.UserControl();
            // The wrapper's height is the sum of both controls and its width is the auth
            // control's. A certificate control wider than the auth control would be clipped.
            _control.Size = new Size(_authCtrl.GetControls().Size.Width, _authCtrl.GetControls().Size.Height) + new Size(0, _certCtrl.Size.Height);
            _control.Controls.Add(_authCtrl.GetControls());
            // The certificate control's Top was shifted before it was added, so it sits directly
            // under the auth control. The shift assumes the auth control itself stays at the top
            // of the wrapper.
            _control.Controls.Add(_certCtrl);
        }

        //*********************************************************************
        //
        // Method:		LanguageChanged
        //
        // Description: Tells the component to reinitialize the dynamic text using
        //              the currently selected language
        //
        // I/O Parameters: None
        //
        //*********************************************************************
        public void LanguageChanged()
        {
            _authCtrl.LanguageChanged();
            _certCtrl.LanguageChanged();
        }

        //*********************************************************************
        //
        // Method:		CheckData
        //
        // Description: Checks the data of both the auth and the certificate controls.
        //
        // I/O Parameters: Returns true if the mandatory data is available
        //
        //*********************************************************************
        public bool CheckData()
        {
            // The && short-circuits, so the certificate control is checked only when the auth data
            // passes. Any message the certificate check would raise is not shown until the auth
            // input is valid.
            return _authCtrl.CheckData() && _certCtrl.CheckData();
        }

        //*********************************************************************
        //
        // Method:		CreateJob
        //
        // Description: Compile the information in the controls into a jobs.
        //
        // I/O Parameters: Job object 
        //
        //*********************************************************************
        public penDirectorJob[] CreateJob(IPen pen, IJobVisual jobVisual)
        {
            // Only the first job of each sub-control is taken, and the auth job comes before the
            // certificate job. If either control returns an empty array this line throws rather
            // than building a shorter list.
            return new penDirectorJob[] {_authCtrl.CreateJob(pen, jobVisual)[0],
                                         _certCtrl.CreateJob(pen, jobVisual)[0]};
        }

        //*********************************************************************
        //
        // Method:		Clear
        //
        // Description: Sets all mode controls to their default values.
        //
        // I/O Parameters: None
        //
        //*********************************************************************
        public void Clear()
        {
            // Both controls are reset in the same order used for language changes and job
            // completion, auth first.
            _authCtrl.Clear();
            _certCtrl.Clear();
        }

        //*********************************************************************
        //
        // Method:		JobCompleted
        //
        // Description: Notifies the auth and certificate controls that the job has completed.
        //
        // I/O Parameters: None
        //
        //*********************************************************************
        public void JobCompleted()
        {
            _authCtrl.JobCompleted();
            _certCtrl.JobCompleted();
        }

        //*********************************************************************
        //
        // Method:		GetControls
        //
        // Description: Returns user contol to be shown in the bottom panel of penDirector
        //
        //*********************************************************************
        public UserControl GetControls()
        {
            // The same wrapper instance is returned on every call, so any state entered in the
            // panel persists between calls.
            return _control;
        }

        //*********************************************************************
        //
        // Method:		GetModeString
        //
        // Description: Returns the localized mode string.
        //
        //*********************************************************************
        public string GetModeString()
        {
            return LocalizationManager.GetString("ID_MODE3_TEXT");
        }

        // *********************************************************************
        //
        // Method:		GetModeInfo
        //
        // Description: Returns the localized information text for the mode.
        //
        // *********************************************************************
        public string GetModeInfo()
        {
            return LocalizationManager.GetString("IDS_NOTEAUTHANDCERT_STRING");
        }
    }
}
