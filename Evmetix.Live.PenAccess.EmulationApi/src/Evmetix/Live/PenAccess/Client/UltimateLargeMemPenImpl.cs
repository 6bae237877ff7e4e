namespace Evmetix.Live.PenAccess.Client
{
    using Evmetix.Live.Common;
    using Evmetix.Live.PenAccess.Common;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Security.Cryptography;
    /// <summary>
    /// Main class of API - Give an access to the all other features of API's.
    /// </summary>
    /// <category name="Device abstraction" />
    internal class UltimateLargeMemPenImpl : IPen, IPenStrokes, IPenMemory, IPenProperties, IPenUpgradeable, ILowLevelPen, IPenMaintenance, IErrorPen, IProgressCallback, IPenHardwareLocation, IPenConnection, IPenEncryption, IPenPGMode, IPenStreaming, IPenStreamWithFeature, IPenNotifications, IPenAudio, IPenStrokesSync, IPenSessions
    {
        #region private variables
        /// <summary>
        /// The property list is shared by every instance of this pen. Each instance passes it to
        /// its own properties helper during construction.
        /// </summary>
        static PropertyID[] _supportedProperies;

        /// <summary>
        /// Each helper field below backs one implemented interface. All are assigned together in
        /// InitializeImplementations, and none is replaced afterwards.
        /// </summary>
        private IPenImpl _iPenImpl;
        private IPenMemoryImpl _iPenMemoryImpl;
        private IPenPropertiesImpl _iPenPropertiesImpl;
        private IPenUpgradeableImpl _iPenUpgradeableImpl;
        private ILowLevelPenImpl _iLowLevelPenImpl;
        private IPenMaintenanceImpl _iPenMaintenanceImpl;
        private IErrorPenImpl _ierrorPenImpl;
        private IPenStrokesImpl _iPenStrokesImpl;

        private IPenHardwareLocationImpl _iPenHardwareLocationImpl;
        private IPenConnectionImpl _iPenConnectionImpl;
        private IPenEncryptionImpl _iPenEncryptionImpl;
        private IPenPGModeImpl _iPenPGModeImpl;

        /// <summary>
        /// Unlike its neighbours, this field is typed as the public interface, so calls go through
        /// IPenStreaming itself.
        /// </summary>
        private IPenStreaming _iPenStreamingImpl;
        private IPenStreamWithFeature _iPenStreamWithFeatureImpl;
        private IPenNotificationsImpl _iPenNotificationsImpl;
        private IPenAudioImpl _iPenAudioImpl;
        private IPenStrokesSyncImpl _iPenStrokesSyncImpl;
        private IPenSessionsImpl _iPenSessionsImpl;

        /// <summary>
        /// This event provides callbacks for the functions in the API that handles long running operations,
        /// if these functions are not using a callback function in their parameters. These functions include
        /// the methods Get pen strokes (<see cref="IPen.GetStrokes()" />), SetProperty (<see cref="IPenProperties.SetProperty(PropertyID, object)" />), SetRtc (<see cref="IPenProperties.SetProperty(PropertyID, object)" />) and
        /// LoadPage (<see cref="IPenUpgradeable.CreateUpgrader(byte[])" />).
        /// It is also possible to register this event on other methods in 
        /// these interfaces: <see cref="IPen" />, <see cref="IPenSessions" />, <see cref="IPenAudio" />, <see cref="IPenMaintenance" />,
        /// <see cref="ILowLevelPen" />.
        /// </summary>
        public event ApiProgressDelegate Progress;
        #endregion private variables

        //Generic API...

        /// <summary>
        /// Initializes a new instance of the <see cref="UltimateLargeMemPenImpl"/> class.
        /// </summary>
        /// <param name="identity">The identity.</param>
        public UltimateLargeMemPenImpl(IPenIdentity identity)
        {
            // Every public member forwards to a helper, so the helpers must exist before any
            // member is used. The constructor builds them all up front.
            InitializeImplementations(identity);
        }

        /// <summary>
        /// Gets the pen memory interface. PenMemory is the where the pen stores strokes.
        /// In most cases on a pen you will also have more than one page (address space
        /// referencing a different paper).
        /// </summary>
        /// <value>The pen memory interface.</value>
        /// <category name="Memory" />
        public IPenMemory PenMemory
        {
            // The feature accessors all forward to _iPenImpl, which is given this object as its
            // owner. What each one returns is decided there, not here.
            get { return _iPenImpl.PenMemory; }
        }

        /// <summary>
        /// Gets the pen auto power interface. AutoPower allows you to set your pen power
        /// down timeout to save battery.
        /// </summary>
        /// <value>The pen auto power interface.</value>
        public IPenAutoPower PenAutoPower
        {
            get { return _iPenImpl.PenAutoPower; }
        }

        /// <summary>
        /// Gets the bluetooth configuration interface. Bluetooth configuration controls the 
        /// bluetooth radio settings of the pen.
        /// </summary>
        /// <value>The bluetooth configuration.</value>
        /// <category name="Security" />
        public IPenBluetooth PenBluetooth
        {
            get { return _iPenImpl.PenBluetooth; }
        }

        /// <summary>
        /// Gets the pen encryption interface. PenEncryption allows you to configure encryption on the pen.
        /// By default a pen has no encryption.
        /// </summary>
        /// <value>The pen encryption interface.</value>
        /// <category name="Security" />
        public IPenEncryption PenEncryption
        {
            get { return _iPenImpl.PenEncryption; }
        }

        /// <summary>
        /// Gets the pen maintenance interface. The pen maintenance interface provides features to clear
        /// pen memory and to do factory reset.
        /// </summary>
        /// <value>The pen maintenance interface.</value>
        /// <category name="Device abstraction" />
        public IPenMaintenance PenMaintenance
        {
            get { return _iPenImpl.PenMaintenance; }
        }

        /// <summary>
        /// Gets the pen strokes pages interface. PenStrokesPages are another way of getting access to the
        /// strokes on the pen. But instead of getting all the strokes directly on the
        /// IPen interface, this interface accesses the strokes as they are stored
        /// internally in the pen's memory. This is useful in certain scenarios where you
        /// only need to access the recent strokes or if you need to have access to all
        /// strokes, but are not able to load them all into memory at once.
        /// </summary>
        /// <value>The pen strokes pages.</value>
        /// <category name="Strokes" />
        public IPenStrokesPages PenStrokesPages
        {
            get { return _iPenImpl.PenStrokesPages; }
        }


        /// <summary>
        /// Gets the pen properties interface. PenProperties provides access to settings on the pen that
        /// could be of interest to the host application. Some settings can be customized
        /// to enrich the host application's experience and integration with Live pen
        /// products.
        /// </summary>
        /// <value>The pen properties interface.</value>
        /// <category name="Supporting features" />
        public IPenProperties PenProperties
        {
            get { return _iPenImpl.PenProperties; }
        }

        /// <summary>
        /// Gets the pen security interface. The pen security interface provides features to perform
        /// encryption, decryption, signing and signature verification.
        /// </summary>
        /// <value>The pen security interface.</value>
        /// <category name="Security" />
        public IPenSecurity PenSecurity
        {
            get { return _iPenImpl.PenSecurity; }
        }

        /// <summary>
        /// Gets the pen upgradeable interface. PenUpgrader is an interface for upgrading the pen software.
        /// This could be a software maintenance release as well as the installation of new
        /// software for example to enable a new pen feature.
        /// </summary>
        /// <value>The pen upgradeable.</value>
        /// <category name="Device abstraction" />
        public IPenUpgradeable PenUpgradeable
        {
            get { return _iPenImpl.PenUpgradeable; }
        }

        /// <summary>
        /// Gets the pen strokes interface.  PenStrokes are the data containing the information that
        /// was recorded when writing with the pen. It is the strokes that can be used to
        /// search for characters and words and it is by this that the Evmetix pen can be used
        /// to control applications. This interface has methods to load and remove strokes.
        /// </summary>
        /// <value>The pen strokes.</value>
        /// <category name="Strokes" />
        public IPenStrokes PenStrokes
        {
            get { return _iPenImpl.PenStrokes; }
        }

        /// <summary>
        /// Gets the hardware location.
        /// </summary>
        /// <value>The hardware location.</value>        
        public IPenHardwareLocation PenHardwareLocation
        {
            get { return _iPenImpl.PenHardwareLocation; }
        }

        /// <summary>
        /// Gets the error pen.
        /// </summary>
        /// <value>The error pen.</value>        
        public IErrorPen ErrorPen
        {
            get { return _iPenImpl.ErrorPen; }
        }

        /// <summary>
        /// Gets the connection object.
        /// </summary>
        /// <value>The connection.</value>        
        public IPenConnection PenConnection
        {
            get { return _iPenImpl.PenConnection; }
        }

        /// <summary>
        /// The Pen Handling button configuration object.
        /// </summary>
        /// <value>The PenButtonConfiguration.</value>
        public IPenButtonConfiguration PenButtonConfiguration
        {
            get { return _iPenImpl.PenButtonConfiguration; }
        }

        /// <summary>
        /// Gets the screen calibration data object.
        /// </summary>
        /// <value>The ScreenCalibrationData.</value>
        public IScreenCalibrationData ScreenCalibrationData
        {
            get { return _iPenImpl.ScreenCalibrationData; }
        }

        /// <summary>
        /// Gets the pairing object.
        /// </summary>
        /// <value>The PenPairing.</value>
        public IPenPairing PenPairing
        {
            get { return _iPenImpl.PenPairing; }
        }

        /// <summary>
        /// Gets the hid object.
        /// </summary>
        /// <value>The PenHidMode.</value>
        public IPenHidMode PenHidMode
        {
            get { return _iPenImpl.PenHidMode; }
        }

        /// <summary>
        /// Gets the IPenStreaming object.
        /// </summary>
        /// <value>The PenStreaming.</value>
        public IPenStreaming PenStreaming
        {
            get { return _iPenImpl.PenStreaming; }
        }

        /// <summary>
        /// Gets the IPenStreamWithFeature object.
        /// </summary>
        /// <value>The PenStreamWithFeature.</value>
        public IPenStreamWithFeature PenStreamWithFeature
        {
            get { return _iPenImpl.PenStreamWithFeature; }
        }

        /// <summary>
        /// Gets the IPenNotifications object.
        /// </summary>
        /// <value>The PenNotifications.</value>
        public IPenNotifications PenNotifications
        {
            get { return _iPenImpl.PenNotifications; }
        }

        /// <summary>
        /// Gets the IPenAudio object.
        /// </summary>
        /// <value>The PenAudio.</value>
        public IPenAudio PenAudio
        {
            get { return _iPenImpl.PenAudio; }
        }

        /// <summary>
        /// Gets the IPenStrokesSync object.
        /// </summary>
        /// <value>The PenStrokesSync.</value>
        public IPenStrokesSync PenStrokesSync
        {
            get { return _iPenImpl.PenStrokesSync; }
        }

        /// <summary>
        /// Gets the IPenSessions object.
        /// </summary>
        /// <value>The PenSessions.</value>
        public IPenSessions PenSessions
        {
            get { return _iPenImpl.PenSessions; }
        }

        /// <summary>
        /// Will notify of updated progress to all regisered callbacks for penevents and for specific async calls.
        /// </summary>
        /// <param name="progressPercents">Progress as an int</param>
        public void PenProgressing(int progressPercents)
        {
            // The handler check runs inside the dispatched action, so it sees the handlers
            // registered at dispatch time. If none are attached by then, the progress update is
            // dropped.
            EventSynchronizer.SendProgressEvent(() =>
            {
                if (Progress != null)
                {
                    // The sender is this pen object, not the helper that reported the progress.
                    Progress(this, progressPercents);
                }
            });       
        }

        /// <summary>
        /// Returns the ID of the pen. Use this ID as a unique identifier of a pen. The ID
        /// returned by GetId()is independent of if a pen is currently connected and if it
        /// has ever been connected.
        /// </summary>
        /// <returns></returns>        
        public string GetId()
        {
            return _iPenImpl.GetId();
        }
        
        /// <summary>
        /// Returns a string with Pen representation with Id
        /// </summary>
        /// <returns>String representing the pen with its Id</returns>
        public override string ToString()
        {
            // The text form is the pen id, so two pen objects with the same id print the same.
            return GetId();
        }

        /// <summary>
        /// Gets the type of the pen, identifying the product.
        /// </summary>
        /// <returns>Pen type</returns>
        public PenType GetPenType()
        {
            return _iPenImpl.GetPenType();
        }

        /// <summary>
        /// Returns the battery status of the pen.
        /// </summary>
        /// <returns>Battery status of the pen. It gets a value in between 0 and 100% </returns>   
        /// <category name="Supporting features" />
        public int GetBatteryStatus()
        {
            return _iPenImpl.GetBatteryStatus();
        }

        /// <summary>
        /// Returns the vendor Id of the pen.
        /// </summary>
        /// <returns>The vendor Id</returns>
        public long GetVID()
        {
            return _iPenImpl.GetVID();
        }

        /// <summary>
        /// Product Id of the pen.
        /// </summary>
        /// <returns>Product Id of the pen.</returns>
        public long GetPID()
        {
            return _iPenImpl.GetPID();
        }

        /// <summary>
        /// Retrieve the version of the firmware used on the pen.
        /// </summary>
        /// <returns>The version</returns>
        public string GetFirmareVersion()
        {
            return _iPenImpl.GetFirmareVersion();
        }

        /// <summary>
        /// Gets the object version.
        /// </summary>
        /// <returns>The object version.</returns>
        public ushort GetObjectVersion()
        {
            return _iPenImpl.GetObjectVersion();
        }

        /// <summary>
        /// Returns true if the pen is an emulated pen.
        /// </summary>
        /// <returns><c>true</c> if the pen is emulated; otherwise, <c>false</c>.</returns>
        public bool IsEmulated()
        {
            return _iPenImpl.IsEmulated();
        }

        /// <summary>
        /// This form is asynchronous and reports through the callback, handing customObject back to
        /// it. The parameterless overload below returns the strokes directly.
        /// </summary>
        public void GetStrokes(EndGetStrokes callback, Object customObject)
        {
            _iPenStrokesImpl.GetStrokes(callback,customObject);
        }

        /// <summary>
        /// Both stroke overloads go to the same strokes helper, so either form returns the same
        /// data.
        /// </summary>
        public IPenData[] GetStrokes()
        {
            return _iPenStrokesImpl.GetStrokes();
        }

        public void RemoveStrokes()
        {
            _iPenStrokesImpl.RemoveStrokes();
        }

        /// <summary>
        /// Gets the total available memory size.
        /// </summary>
        /// <returns></returns>
        public Int64 GetTotalMemory()
        {
            return _iPenMemoryImpl.GetTotalMemory();
        }

        /// <summary>
        /// Gets the total space used.
        /// </summary>
        /// <returns></returns>
        public Int64 GetUsedMemory()
        {
            return _iPenMemoryImpl.GetUsedMemory();
        }

        /// <summary>
        /// Returns the pen property value that corresponds to propertyId.
        /// </summary>
        /// <param name="propertyId">the Key for property we want to retrieve value. </param>
        /// <returns>The value represented as a object.</returns>
        public object GetProperty(PropertyID propertyId)
        {
            // Whether a property exists, and its type, is decided by the properties helper built
            // from the shared supported-property list.
            return _iPenPropertiesImpl.GetProperty(propertyId);
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="propertyId">The property id.</param>
        /// <param name="value">The value.</param>
        public void SetProperty(PropertyID propertyId, object value)
        {
            _iPenPropertiesImpl.SetProperty(propertyId, value);
        }

        /// <summary>
        /// Return true if pen supports specified property
        /// </summary>
        /// <param name="propertyId">The property id.</param>
        /// <returns></returns>
        public bool HasProperty(PropertyID propertyId)
        {
            return _iPenPropertiesImpl.HasProperty(propertyId);
        }

        /// <summary>
        /// Retrieves the property ids of supported properties, including extended ones.
        /// </summary>
        public PropertyID[] GetSupportedProperties()
        {
            return _iPenPropertiesImpl.GetSupportedProperties();
        }


        /// <summary>
        /// Creates a new Evmetix pen firmware upgrador which in turn will upgrade the pen to a newer firmware version when requested.
        /// </summary>
        /// <param name="firmwarePackage">sw firmware package that should be used to upgrade the pen with</param>        
        public IPenUpgrader CreateUpgrader(Byte[] firmwarePackage)
        {
            // The package is passed on without being checked. This call only creates the upgrader,
            // and the upgrade runs when that upgrader is used.
            return _iPenUpgradeableImpl.CreateUpgrader(firmwarePackage);
        }

        /// <summary>
        /// Gets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to retrieve.</param>        
        public Stream Get(string id)
        {
            // The synchronous and callback forms of Get and Set share one low-level helper. The
            // callback forms pass customObject back unchanged.
            return _iLowLevelPenImpl.Get(id);
        }

        /// <summary>
        /// Gets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to retrieve.</param>
        /// <param name="callback">The callback to call on operation end.</param>
        /// <param name="customObject">The argument to hand back to callback function.</param>
        public void Get(string id, EndGet callback, object customObject)
        {
            _iLowLevelPenImpl.Get(id, callback, customObject);
        }

        /// <summary>
        /// Sets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to set.</param>
        /// <param name="data">The data of the object.</param>        
        public void Set(string id, Stream data)
        {
            _iLowLevelPenImpl.Set(id, data);
        }

        /// <summary>
        /// Sets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to set.</param>
        /// <param name="data">The data of the object.</param>
        /// <param name="callback">The callback to call on operation end.</param>
        /// <param name="customObject">The argument to hand back to callback function.</param>
        public void Set(string id, Stream data, EndSet callback, object customObject)
        {
            _iLowLevelPenImpl.Set(id, data, callback, customObject);
        }

        /// <summary>
        /// Removes object with given path 
        /// </summary>
        /// <param name="id">The id of the object to remove.</param>
        public void Remove(string id)
        {
            _iLowLevelPenImpl.Remove(id);
        }


        /// <summary>
        /// Restores pen to its default configuration (and call backups).
        /// </summary>
        /// <remarks>
        /// Api will call back before pen restarts.
        /// </remarks>        
        public void FactoryReset()
        {
            // The helper was constructed with this pen, so the callback before the pen restarts
            // comes through this object.
            _iPenMaintenanceImpl.FactoryReset();
        }

        /// <summary>
        /// Retrievs pen log data.
        /// </summary>        
        public Byte[][] GetPenLogs()
        {
            return _iPenMaintenanceImpl.GetPenLogs();
        }

        /// <summary>
        /// Clears the memory of the pen
        /// </summary>        
        public void ClearMemory()
        {
            _iPenMaintenanceImpl.ClearMemory();
        }

        /// <summary>
        /// Retrievs last occured error on pen. Use to determinate if pen is in a working state.
        /// </summary>
        /// <returns></returns>        
        public PEN_ERROR GetError()
        {
            // The error helper is also given this pen. GetPenSpecificError is only meaningful when
            // GetError reports an error.
            return _ierrorPenImpl.GetError();
        }

        /// <summary>
        /// Retrieves pen specific error information if GetError() != 0
        /// </summary>
        /// <returns></returns>        
        public UInt64 GetPenSpecificError()
        {
            return _ierrorPenImpl.GetPenSpecificError();
        }

        /// <summary>
        /// Tells API to try and recover from the current error state. The exact behavior will vary depending on the error.
        /// </summary>        
        public PEN_ERROR Recover()
        {
            return _ierrorPenImpl.Recover();
        }

        /// <summary>
        /// Returns the USB port the pen is plugged in to.
        /// </summary>
        /// <returns>USB port.</returns>        
        public UInt32 GetPort()
        {
            // The hardware location helper is built without the pen identity, so port and hub do
            // not depend on which pen this is.
            return _iPenHardwareLocationImpl.GetPort();
        }

        /// <summary>
        /// Returns the USB hub (id) the pen is plugged in to.
        /// </summary>
        /// <returns>Id of the hub used.</returns>       
        public UInt32 GetHub()
        {
            return _iPenHardwareLocationImpl.GetHub();
        }

        /// <summary>
        /// returns the connection type
        /// </summary>
        /// <returns>Connection type.</returns>        
        public ConnectionType GetConnection()
        {
            return _iPenConnectionImpl.GetConnection();
        }


        #region IPenEncryption implementation
        /// <summary>
        /// Installs the certificate on the pen.
        /// </summary>
        /// <param name="info">The certificate information.</param>
        /// <param name="rsaExponentBuffer">The public key exponent buffer.</param>
        /// <param name="rsaModulusBuffer">The public key modulus buffer.</param>
        /// <param name="digitalSignature">The digital signature buffer.</param>         
        public void InstallCertificate(CertificateInformation info, byte[] rsaExponentBuffer, byte[] rsaModulusBuffer, byte[] digitalSignature)
        {
            _iPenEncryptionImpl.InstallCertificate(info, rsaExponentBuffer, rsaModulusBuffer, digitalSignature);
        }

        /// <summary>
        /// Installs the certificate on the pen.
        /// </summary>
        /// <param name="evmetixCertificate">The certificate to install</param>
        public void InstallCertificate(EvmetixEncryptionCertificate evmetixCertificate)
        {
            _iPenEncryptionImpl.InstallCertificate(evmetixCertificate);
        }

        /// <summary>
        /// Gets the certificate info.
        /// </summary>        
        public CertificateInformation GetCertificateInfo()
        {
            return _iPenEncryptionImpl.GetCertificateInfo();
        }

        /// <summary>
        /// Removes the certificate on the pen.
        /// </summary>        
        public void ClearCertificate()
        {
            _iPenEncryptionImpl.ClearCertificate();
        }

        /// <summary>
        /// Determines whether the pen has a signing key.
        /// </summary>
        /// <returns>
        /// <c>true</c> if pen has a signing key; otherwise, <c>false</c>.
        /// </returns>        
        public bool HasSigningKey()
        {
            return _iPenEncryptionImpl.HasSigningKey();
        }

        /// <summary>
        /// Installs the pen signing key.
        /// </summary>
        /// <param name="key">The key.</param>
        public void InstallSigningKey(RSAParameters key)
        {
            _iPenEncryptionImpl.InstallSigningKey(key);
        }

        /// <summary>
        /// Clears the pen signing key.
        /// </summary>        
        public void ClearSigningKey()
        {
            _iPenEncryptionImpl.ClearSigningKey();
        }

        /// <summary>
        /// Determines whether the pen has a certificate authenticator.
        /// </summary>
        /// <returns>
        /// <c>true</c> if pen has a certificate authenticator; otherwise, <c>false</c>.
        /// </returns>        
        public bool HasCertificateAuthenticator()
        {
            return _iPenEncryptionImpl.HasCertificateAuthenticator();
        }

        /// <summary>
        /// Installs the certificate authenticator.
        /// </summary>
        /// <param name="oldCertificateAuthenticator">The old certificate authenticator.</param>
        /// <param name="newCertificateAuthenticator">The new certificate authenticator.</param>        
        public void InstallCertificateAuthenticator(byte[] oldCertificateAuthenticator, byte[] newCertificateAuthenticator)
        {
            _iPenEncryptionImpl.InstallCertificateAuthenticator(oldCertificateAuthenticator, newCertificateAuthenticator);
        }

        /// <summary>
        /// Installs the certificate authenticator.
        /// </summary>
        /// <param name="oldCertificateAuthenticator">The old certificate authenticator.</param>
        /// <param name="newCertificateAuthenticator">The new certificate authenticator.</param>        
        public void InstallCertificateAuthenticator(CertificateAuthenticator oldCertificateAuthenticator, CertificateAuthenticator newCertificateAuthenticator)
        {
            // The certificate authenticators are unwrapped to their byte form and passed to the
            // byte-array overload. A null argument throws a NullReferenceException here, before
            // the pen is reached.
            _iPenEncryptionImpl.InstallCertificateAuthenticator(oldCertificateAuthenticator.BytesValue, newCertificateAuthenticator.BytesValue);
        }        
        #endregion IPenEncryption implementation

        #region IPenPGMode implementation
        /// <summary>
        /// Enables enterprise mode on the pen.
        /// This is an internal API not for external partners to use.
        /// It is used internally by EvmetixLive Desktop.
        /// </summary>        
        public void EnablePGMode()
        {
            // PG mode is switched on only. This interface has no call to turn it off or to query
            // it.
            _iPenPGModeImpl.EnablePGMode();
        }        
        #endregion

        #region IPenStreaming implementation
        /// <summary>
        /// Set streaming mode on the pen.
        /// </summary>
        /// <param name="enabled">if set to <c>true</c> enabled.</param>        
        public void SetStreamingEnabled(bool enabled)
        {
            _iPenStreamingImpl.SetStreamingEnabled(enabled);
        }

        /// <summary>
        /// Determines whether streaming is enabled.
        /// </summary>
        /// <returns>
        /// <c>true</c> if [is streaming enabled]; otherwise, <c>false</c>.
        /// </returns>        
        public bool IsStreamingEnabled()
        {
            return _iPenStreamingImpl.IsStreamingEnabled();
        }
        #endregion

        #region IPenStreamWithFeature implementation
        /// <summary>
        /// Sets the features for the stream settings.
        /// </summary>
        /// <param name="settings">The settings.</param>        
        public void SetStreamFeaturesSettings(PenStreamWithFeatureInfo settings)
        {
            // Both settings overloads go to the same stream-features helper. The overload is
            // chosen by the settings type at compile time.
            _iPenStreamWithFeatureImpl.SetStreamFeaturesSettings(settings);
        }

        /// <summary>
        /// Sets the features for the stream settings.
        /// </summary>
        /// <param name="settings">The settings.</param>        
        public void SetStreamFeaturesSettings(PenStreamWithFeatureInfo2 settings)
        {
            _iPenStreamWithFeatureImpl.SetStreamFeaturesSettings(settings);
        }
        #endregion

        #region IPenNotifications implementation
        /// <summary>
        /// Enables/disables pen notifications.
        /// </summary>
        /// <param name="enabled">if set to <c>true</c> enabled.</param>        
        public void SetNotificationsEnabled(bool enabled)
        {
            _iPenNotificationsImpl.SetNotificationsEnabled(enabled);
        }

        /// <summary>
        /// Sets the notifications types that are to be enabled.
        /// </summary>
        /// <param name="type">Pen Notification Type</param>        
        public void SetNotificationsFilter(PenNotificationType type)
        {
            // The filter selects which notification types are delivered. Turning notifications on
            // or off is a separate call, SetNotificationsEnabled.
            _iPenNotificationsImpl.SetNotificationsFilter(type);
        }
        #endregion

        #region IPenAudio implementation
        /// <summary>
        /// Starts audio recording. The descibed filename should have the wav suffix.
        /// </summary>
        /// <param name="filename">The filename to save the audio stream to.</param>        
        public void StartAudioRecording(string filename)
        {
            // The filename is passed through as given. The wav suffix is expected but not checked
            // here.
            _iPenAudioImpl.StartAudioRecording(filename);
        }

        /// <summary>
        /// Stops the audio recording.
        /// </summary>        
        public void StopAudioRecording()
        {
            _iPenAudioImpl.StopAudioRecording();
        }

        /// <summary>
        /// Determines whether the audio recording are started
        /// </summary>
        /// <returns>
        /// <c>true</c> if the recoding started; otherwise, <c>false</c>.
        /// </returns>        
        public bool IsAudioRecordingStarted()
        {
            return _iPenAudioImpl.IsAudioRecordingStarted();
        }

        /// <summary>
        /// Starts the audio playback. The descibed filename should have the wav suffix.
        /// </summary>
        /// <param name="filename">The filename to playback.</param>
        /// <param name="offset">The offset in audio stream to start the playback from.</param>        
        public void StartAudioPlayback(string filename, uint offset)
        {
            // Offset is a position in the audio stream where playback starts, passed through
            // unchanged.
            _iPenAudioImpl.StartAudioPlayback(filename, offset);
        }

        /// <summary>
        /// Stops the audio playback.
        /// </summary>        
        public void StopAudioPlayback()
        {
            _iPenAudioImpl.StopAudioPlayback();
        }

        /// <summary>
        /// Determines whether the audio playback are started.
        /// </summary>
        /// <returns>
        /// <c>true</c> if the playback started; otherwise, <c>false</c>.
        /// </returns>        
        public bool IsAudioPlaybackStarted()
        {
            return _iPenAudioImpl.IsAudioPlaybackStarted();
        }
        #endregion IPenAudio implementation

        #region IPenStrokesSync implementation
        /// <summary>
        /// Gets range of strokes in pen that are eligible for synchronization with application.
        /// </summary>
        /// <param name="rangeStart">The range start.</param>
        /// <param name="rangeEnd">The range end.</param>        
        public void GetStrokesSyncRange(out long rangeStart, out long rangeEnd)
        {
            // The range returned here is meant to be passed back into SyncStrokes.
            _iPenStrokesSyncImpl.GetStrokesSyncRange(out rangeStart, out rangeEnd);
        }

        /// <summary>
        /// Synchronizes with application a range of strokes in pen. The range can be acquired by calling GetStrokesSyncRange.
        /// </summary>
        /// <param name="rangeStart">The range start.</param>
        /// <param name="rangeEnd">The range end.</param>
        /// <returns>A new pen data object containing streamed strokes</returns>        
        public IPenData SyncStrokes(long rangeStart, long rangeEnd)
        {
            // Each call returns a new pen data object for the given range. Out-of-range bounds are
            // handled by the sync helper.
            return _iPenStrokesSyncImpl.SyncStrokes(rangeStart, rangeEnd);
        }
        #endregion

        #region IPenSessions implementation
        /// <summary>
        /// Returns an array with names of all sessions currently stored on the pen.
        /// </summary>
        /// <returns>The array with names of all sessions currently stored on the pen.</returns>        
        public string[] GetSessionNames()
        {
            // Session names from this list are the keys accepted by GetSessionBytes and
            // RemoveSession.
            return _iPenSessionsImpl.GetSessionNames();
        }

        /// <summary>
        /// Returns bytes representation of serialized pen data of the session identified by the sessionName.
        /// </summary>
        /// <param name="sessionName">The session name.</param>
        /// <returns>Bytes representation of serialized pen data of the session.</returns>        
        public byte[] GetSessionBytes(string sessionName)
        {
            return _iPenSessionsImpl.GetSessionBytes(sessionName);
        }

        /// <summary>
        /// Removes the session from the pen.
        /// </summary>
        /// <param name="sessionName">Name of the session to remove.</param>        
        public void RemoveSession(string sessionName)
        {
            _iPenSessionsImpl.RemoveSession(sessionName);
        }
        #endregion
        
        #region private methods

        /// <summary>
        /// Order matters for the first line only. _iPenImpl serves every feature accessor, while
        /// the other helpers are independent of each other.
        /// </summary>
        private void InitializeImplementations(IPenIdentity identity)
        {
            // The pen type is fixed to UltimateLargeMem for this class, whatever the identity
            // carries.
            _iPenImpl = new IPenImpl(this, identity, PenType.UltimateLargeMem);
            _iPenMemoryImpl = new IPenMemoryImpl(identity);
            // The shared static list is handed over here, so every pen of this class reports the
            // same supported properties.
            _iPenPropertiesImpl = new IPenPropertiesImpl(identity, _supportedProperies);
            _iPenUpgradeableImpl = new IPenUpgradeableImpl(this, identity);
            _iLowLevelPenImpl = new ILowLevelPenImpl(this,identity);
            _iPenMaintenanceImpl = new IPenMaintenanceImpl(this,identity);
            _ierrorPenImpl = new IErrorPenImpl(this, identity);
            _iPenStrokesImpl = new IPenStrokesImpl(this, identity);
            // This helper alone receives neither the pen nor its identity.
            _iPenHardwareLocationImpl = new IPenHardwareLocationImpl();
            _iPenConnectionImpl = new IPenConnectionImpl(identity);
            _iPenEncryptionImpl = new IPenEncryptionImpl(identity);
            _iPenPGModeImpl = new IPenPGModeImpl(identity);

            _iPenStreamingImpl = new IPenStreamingImpl(identity);
            _iPenStreamWithFeatureImpl = new IPenStreamWithFeatureImpl(identity);
            _iPenNotificationsImpl = new IPenNotificationsImpl(identity);
            _iPenAudioImpl = new IPenAudioImpl(identity);
            _iPenStrokesSyncImpl = new IPenStrokesSyncImpl(this, identity);
            _iPenSessionsImpl = new IPenSessionsImpl(this, identity);
        }
        #endregion
    }
}
