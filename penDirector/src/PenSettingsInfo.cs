/*
 * Defines the base for pen settings pages, together with result codes and a bundle of display
 * values. Subclasses implement the abstract load, save and binding members, while the base keeps
 * the tab, serial and owner name. GetPenTitleAsync reads the owner name on a worker thread through
 * the tab's UpdateUIAsync and then refreshes the tab's combo items on the UI thread.
 */
using CommonLogging;
using System;
using System.Threading;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

namespace penDirector
{
    /// <summary>
    /// Outcome of a background pen read; GetPenTitleAsync retries only on InProgressError.
    /// </summary>
    public enum UpdateInfoResult
    {
        Succes,
        InProgressError,
        AlreadyLinkedError,
        PenLocked,
        OtherError
    }

    public struct UIUpdateValues
    {
        /// <summary>
        /// Conversion from bool yields a blank set of values, and the argument is ignored, so true
        /// and false give the same result. Strings and nullable flags are null, while LeftHand is
        /// false rather than null. LicExpire keeps its default null, and OffSupportedValues is a
        /// one-element array holding 0.
        /// </summary>
        public static implicit operator UIUpdateValues(bool b)
        {
            UIUpdateValues res = new UIUpdateValues();

            res.UsedMemory = null;
            res.BatteryStatus = null;
            res.PenTime = null;
            res.Name = null;
            res.Email = null;
            res.Phone = null;
            res.Pin = null;
            res.BtAddress = null;
            res.ConnectionType = ConnetionTypeInternal.None;
            res.IsBtOn = null;
            res.BtDisc = null;
            res.LeftHand = false;
            res.Autopower = 0;
            res.IsOffSupportedFillOK = false;
            res.IsPasswordSet = false;
            res.OffSupportedValues = new int[1];

            return res;
        }

        public string UsedMemory;
        public string BatteryStatus;
        public string PenTime;
        public string Name;
        public string Email;
        public string Phone;
        public string Pin;
        public string BtAddress;
        public string LicExpire;

        public ConnetionTypeInternal ConnectionType;

        // bluetooth status
        public bool? IsBtOn;
        public bool? BtDisc;

        public bool? LeftHand;
        public int Autopower;

        // off timeout
        public bool IsOffSupportedFillOK;
        public bool IsPasswordSet;
        public int[] OffSupportedValues;
    }

    public abstract class PenSettingsInfo
    {
        /// <summary>
        /// Assigning true runs the bool conversion above, so every instance starts with the blank
        /// values.
        /// </summary>
        protected UIUpdateValues _UIValues = true;

        protected PenSettingsTab _settingsTab;

        protected string _penSerial = "";
        protected string _penOwner = "";

        protected static Thread _currentRunningThread = null;

        protected PenSettingsInfo(PenSettingsTab settingsTab)
        {
            _settingsTab = settingsTab;
        }

        public abstract bool  InfoChanged(object newInfo);
        public abstract void  UpdateInfo();
        public abstract void UpdateMemoryInfo();
        public abstract void UpdateSpecificInfo();        
        public abstract bool  IsModified();
        public abstract void  SaveInfo();

        /// <summary>
        /// Defaults for pages without error support: never in error, an empty message, and recovery
        /// reported as successful.
        /// </summary>
        public virtual bool IsInErrorMode() {return false;}
        public virtual string ErrorMessage {get {return "";} }
        public virtual  bool TryToRecover() { return true; }
        public abstract string GetPenSerial();
        public abstract string GetPenTitle();
        public abstract void BindUserControls(IPagesSheet sheet);
        public abstract void UnbindUserControls();
        public abstract void BindControls();
        public abstract void UnbindControls();
        public abstract IPenSettingsLayout GetBindedCtrl();
        public abstract void DisableDataChange();

        protected void GetPenTitleAsync(IPen pen)
        {
            try
            {
                // With no pen, nothing is scheduled and the serial and owner keep their previous
                // values.
                if (pen == null)
                    return;

                _penSerial = GetPenSerial();

                // The getting the property may take some time,
                // so fetch it in the background and update the UI afterwards

                this._settingsTab.UpdateUIAsync<UpdateInfoResult>(() =>
                {
                    // NOTE!
                    // Everything inside this lambda is executed on a worker thread.
                    // All update related to the _settingsTab object must be invoked on UI thread!

                    IPenSecurity penLocked = pen as IPenSecurity;

                    // A locked pen skips the property read but still reports Succes, leaving
                    // _penOwner unchanged; a pen without IPenSecurity is treated as unlocked.
                    if (penLocked == null || !penLocked.IsLocked())
                    {
                        try
                        {
                            IPenProperties prop = pen as IPenProperties;
                            // The as cast gives null for a non-string value, so _penOwner can
                            // become null. A pen that is not IPenProperties throws here and ends
                            // in the general catch as OtherError.
                            _penOwner = prop.GetProperty(PropertyID.PENNAME) as string;
                        }
                        catch (PenException exc)
                        {
                            if (exc.ErrorCode == PEN_ERROR.PEN_ERROR_INPROGRESS)
                                return UpdateInfoResult.InProgressError;
                            return UpdateInfoResult.OtherError;
                        }
                        catch
                        {
                            // Failed to retrieve the property.
                            return UpdateInfoResult.OtherError;
                        }
                    }

                    return UpdateInfoResult.Succes;

                }
                // next task
                , (res) =>
                    {
                        // This is the lambda the will execute
                        // after the worker above has returned.
                        //
                        // It is guaranteed to be run on the UI thread!

                        UpdateInfoResult result = res.Result;
                        // A busy pen starts a whole new attempt, including the serial read, and
                        // skips the combo refresh. This repeats for as long as the pen answers in
                        // progress.
                        if (result == UpdateInfoResult.InProgressError)
                        {
                            // try it again..
                            GetPenTitleAsync(pen);
                            return;
                        }

                        // Reached for both Succes and OtherError, so the combo is refreshed even
                        // when the owner could not be read.
                        this._settingsTab.UpdateComboItems();
                    });
            }
            catch (Exception exc)
            {
                // Catches only failures raised while scheduling, such as from GetPenSerial or
                // UpdateUIAsync; the worker lambda reports its own failures as result codes.
                FileLoggerImpl.Instance.error("Failed to get pen title", exc);
            }

        }
    }
}
