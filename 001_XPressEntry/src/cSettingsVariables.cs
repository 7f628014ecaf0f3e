#pragma warning disable 108
#pragma warning disable 114
using System;
using System.Collections;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Ralvaria.Utilities;

namespace XPressEntry
{
    public partial class cSettingsVariables
    {
        /// <summary>
        /// Assigns defaults straight to the backing fields rather than through the properties, so
        /// none of these initial values is recorded as a change.
        /// </summary>
        public cSettingsVariables()
        {
            // The change table is null here and only created as the last step, so any setter run
            // earlier in the constructor would reach SetChanged with a null table while m_bloading
            // is false.
            m_htAllChangedSettings = null;
            // With loading off, every later setter call that changes a value is recorded in the
            // change table.
            m_bloading = false;
            _sChangedSettings = "";
            _bAllowEditingExternalData = false;
            _wiegandFormatData = "a";
            // The three server ports default to consecutive numbers 30000, 30001 and 30002.
            _xPressEntryServerPort = 30000;
            _xPressEntryServerSSLPort = 30001;
            _webSocketPort = 30002;
            _WebSocketPushInterval = 5000;
            _SSLCertThumbprint = "";
            _WebSocketSSL = false;
            _sSLEnabled = false;
            _allowHTTPWhileSSL = false;
            _UseLegacyHTTPServer = true;
            _webOccupancyPort = 30006;
            _userFieldsNotToSync = "";
            _limit = 2500;
            _iPagination = 1000;
            _lastXPEActivity = "";
            _syncDataManagerActivities = false;
            _updateUserCurrentZoneOnVerify = true;
            // The m suffix makes this a decimal zero, matching the field's decimal type.
            _exitUserAfterTime = 0m;
            _autoExitWithoutBadgeActivity = false;
            _autoExitBadgeTypeIDs = "";
            _mainAppFunction = "Entry / Exit";
            _requireAdminToAddEdit = true;
            _oDSServer = "";
            // -1 is the default port here, unlike the positive defaults used for the other ports.
            _oDSServerPort = -1;
            _oDSUser = "";
            _oDSPass = "";
            _oDSHost = "";
            _nCDoor = "";
            _nCUser = "";
            _nCZone = "";
            _nCCompany = "Company";
            _nCPluralDoor = "";
            _nCPluralUser = "";
            _nCPluralZone = "";
            _nCPluralCompanies = "Companies";
            _nCFirstName = "";
            _nCLastName = "";
            _createEmergencyUserAtMuster = true;
            _employeesHash = "";
            _equipmentHash = "";
            _readersHash = "";
            _doorsHash = "";
            _highlightOccupants = false;
            _occupantHighlightDuration_1 = 4;
            _occupantHighlightDuration_2 = 8;
            _occupantHighlightDuration_3 = 12;
            _bTriggerDataManagerActivities = true;
            _bShowFacilityCodeInGrid = false;
            _bShowBadgeExternalIdInGrid = false;
            _bShowBadgePINInGrid = false;
            _bSyncUsersWithoutBadges = true;
            _bWatchLists = false;
            _sMifareKeyA = "00";
            _sMifareKeyB = "00";
            _sMifareSettings = "00;00;00;00;00;00;00";
            _sMusterEmails = "";
            _sMusterReportName = "Past Muster";
            _bPrintVisitorBadgesOnCheckin = false;
            _iBadgePrintResolution = 1;
            _bFillInBadBadgeScans = true;
            _bEnforceStrictPassword = true;
            _bShowDoorGPSCoordinates = false;
            _bShowGPSColumnsInActivityHistory = false;
            _timeBetweenEmailBatches = 60;
            _iMaxTimeToHoldEmail = 300;
            _iSendEmailIfNotSeen = 20;
            _dataManagerFolder = "";
            _updatedDefaultReportLocation = "";
            _updatedDefaultReportFilesLocation = "";
            _thumbnailQuality = 50;
            _thumbnailSize = 200;
            _handheldSetupNumberDevices = 0;
            _handheldSetupPrefixName = "Handheld ";
            _handheldSetupAutoCreateDoors = false;
            _handheldSetupReaderProfileID = -1;
            _serverHostName = "";
            _disableLessSecureRegistration = false;
            _showReaderMerging = false;
            _showIDScanOptions = false;
            _showReaderTimezones = false;
            _showRFID = true;
            _showTimezones = true;
            _showHolidays = true;
            _showPreRegistration = true;
            _showBadgeLayouts = true;
            _showMusterSites = true;
            _showMaps = false;
            _onlyShowUsersToNonAdmin = false;
            _ShowAndSortByLastReaderScan = false;
            _AllowStartMuster = false;
            _MusterUserinMusterZonesOnStart = false;
            // Each Size is width then height, so tiles default to 100x100, while muster and
            // occupancy tiles default to 250 wide by 150 high.
            _TileImageSize = new System.Drawing.Size(100, 100);
            _MusterTileSize = new System.Drawing.Size(250, 150);
            _OccupancyTileSize = new System.Drawing.Size(250, 150);
            // Built from the culture active when the object is created, for example "M/d/yyyy
            // h:mm:ss tt" under en-US, so later culture changes do not alter it.
            _timestampDisplayFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern;
            _AutoExitCheckInSeconds = 60;
            _LetsEncryptToken = "";
            _LetsEncryptKey = "";
            _LetsEncryptDomains = "";
            _LetsEncryptEmail = "";
            _LetsEncryptAccountKey = "";
            _LetsEncryptCertRenewalPeriod = 0;
            _ApiV2HttpPort = 8989;
            _ApiV2HttpsPort = 8990;
            _maxActivitySize = 100000;
            _IncludeGUIDINDataManagerLog = false;
            _AES256ZipPassword = true;
            _HTTPCacheAgeLimit = 60;
            _ProcessBadgeActivityPairing = true;
            _RequireSHA256Credentials = false;
            _ValidateData = true;
            _QueueReaderUpdatesForHandheldStatus = true;
            _BShowDoorExternalData2 = false;
            _BDisableUserOccupancy = false;
            _BEnableUserAccessCountReset = false;
            _IUserAccessCountResetTime = 0;
            _BShowFreedomReaderForm = false;
            _BEnableVehicles = false;
            _BEnableGenderField = false;
            // Created last; from here on setters can record into it.
            m_htAllChangedSettings = new Hashtable();
        }
        #region "Change Settings needed for Web Services"

        /// <summary>
        /// Returns the live table itself, so callers who edit it change what is tracked;
        /// GetChangedSettings returns the same object.
        /// </summary>
        public Hashtable AllChanged
        {
            get
            {
                return m_htAllChangedSettings;
            }
        }

        /// <summary>
        /// Holds whatever SerializeHash last produced or was stored before DeserializeHash, and
        /// does not follow the table until SerializeHash runs again.
        /// </summary>
        public string AllChangedValue
        {
            get
            {
                return _sChangedSettings;
            }
        }

        /// <summary>
        /// Converts the change table to Base64 text in _sChangedSettings; returns false and puts
        /// the exception message in sErr on failure.
        /// </summary>
        public bool SerializeHash(ref string sErr)
        {
            bool functionReturnValue = true;
            try
            {
                // If serialization throws, the assignment never happens and the earlier text in
                // _sChangedSettings stays.
                _sChangedSettings = modGeneral.SerializeDatatoB64(m_htAllChangedSettings);
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                functionReturnValue = false;
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Rebuilds the change table from the Base64 text in _sChangedSettings, the reverse of
        /// SerializeHash.
        /// </summary>
        public bool DeserializeHash(ref string sErr)
        {
            bool functionReturnValue = true;
            try
            {
                // Null or empty text is reported as a failure instead of producing an empty table.
                if (!string.IsNullOrEmpty(_sChangedSettings))
                    m_htAllChangedSettings = (Hashtable)modGeneral.DeSerializeDataFromB64(_sChangedSettings);
                else
                {
                    // sErr is only written on failure, so callers should read it only when the
                    // method returns false.
                    sErr = "Settings do not exist";
                    functionReturnValue = false;
                }
            }
            catch (Exception ex)
            {
                functionReturnValue = false;
                sErr = ex.Message;
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Turns an accessor name such as "set_IDBVersion" into "IDBVersion", the key used in the
        /// change table.
        /// </summary>
        private string FixMethodName(string sName)
        {
            // Replace removes every occurrence, not just a leading one, so a property whose name
            // contains "get_" or "set_" would lose those parts too.
            return sName.Replace("get_", "").Replace("set_", "");
        }

        /// <summary>
        /// Only the latest value per key is kept because the indexer overwrites. For example,
        /// setting a bool from true to false records false, and setting it back to true records
        /// true; the entry stays because the compare is against the previous value, not the value
        /// at load time.
        /// </summary>
        private void SetChanged(string sKey, object value, object previous_value)
        {
            // While m_bloading is true, values are stored by the setters but nothing is recorded.
            if (!m_bloading)
            {
                // Uses the Visual Basic object comparison with binary text compare, so values that
                // compare equal, such as the same boxed int, record nothing.
                if (!Operators.ConditionalCompareObjectEqual(value, previous_value, false))
                {
                    m_htAllChangedSettings[sKey] = value;
                }
            }
        }

        /// <summary>
        /// Empties the table only; the text in _sChangedSettings is left as it was.
        /// </summary>
        public void ClearChanges()
        {
            m_htAllChangedSettings.Clear();
        }

        public Hashtable GetChangedSettings()
        {
            return m_htAllChangedSettings;
        }
        #endregion

        /// <summary>
        /// Every setter below follows the same three steps, and the old field value must be read
        /// before it is overwritten so that SetChanged can compare against it.
        /// </summary>
        public bool BAllowEditingExternalData
        {
            get
            {
                return _bAllowEditingExternalData;
            }
            set
            {
                // GetCurrentMethod runs inside the setter, so Name is
                // "set_BAllowEditingExternalData", and the key becomes
                // "BAllowEditingExternalData".
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                // Boxes both bools so SetChanged can compare them and store the new value.
                SetChanged(sChangedVar, value, _bAllowEditingExternalData);
                // Stored even when loading is on or nothing changed, so the field always holds the
                // last value set.
                _bAllowEditingExternalData = value;
            }
        }

        public string SDatabaseName
        {
            get
            {
                return _sDatabaseName;
            }
            set
            {
                // The key is the property name, so renaming the property renames the key stored in
                // the change table.
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _sDatabaseName);
                _sDatabaseName = value;
            }
        }

        public string sWebPath
        {
            get
            {
                return _sWebPath;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _sWebPath);
                _sWebPath = value;
            }
        }

        /// <summary>
        /// Same pattern: the key recorded for this property is "bNginxEasySetup", with the
        /// lower-case prefix kept as written.
        /// </summary>
        public bool bNginxEasySetup
        {
            get
            {
                return _bNginxEasySetup;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _bNginxEasySetup);
                _bNginxEasySetup = value;
            }
        }

        public bool bNginxAllowHttp
        {
            get
            {
                return _bNginxAllowHttp;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _bNginxAllowHttp);
                _bNginxAllowHttp = value;
            }
        }

        /// <summary>
        /// Stores any int without a range check, and records a change only when the port number
        /// differs from the current one.
        /// </summary>
        public int iNginxHttpPort
        {
            get
            {
                return _iNginxHttpPort;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _iNginxHttpPort);
                _iNginxHttpPort = value;
            }
        }

        public bool bNginxUseHttps
        {
            get
            {
                return _bNginxUseHttps;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _bNginxUseHttps);
                _bNginxUseHttps = value;
            }
        }

        public int iNginxHttpsPort
        {
            get
            {
                return _iNginxHttpsPort;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _iNginxHttpsPort);
                _iNginxHttpsPort = value;
            }
        }

        public string sNginxCertificatePath
        {
            get
            {
                return _sNginxCertificatePath;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _sNginxCertificatePath);
                _sNginxCertificatePath = value;
            }
        }

        public string sNginxCertificateKeyPath
        {
            get
            {
                return _sNginxCertificateKeyPath;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _sNginxCertificateKeyPath);
                _sNginxCertificateKeyPath = value;
            }
        }

        /// <summary>
        /// Recorded under the key "IDBVersion" whenever a different version number is assigned
        /// while not loading.
        /// </summary>
        public int IDBVersion
        {
            get
            {
                return _iDBVersion;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _iDBVersion);
                _iDBVersion = value;
            }
        }

        /// <summary>
        /// String settings compare by text, so assigning the same text again records nothing.
        /// </summary>
        public string WiegandFormatData
        {
            get
            {
                return _wiegandFormatData;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _wiegandFormatData);
                _wiegandFormatData = value;
            }
        }

        public bool ProcessAlphaNumericalBadge
        {
            get
            {
                return _processAlphaNumericalBadge;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _processAlphaNumericalBadge);
                _processAlphaNumericalBadge = value;
            }
        }

        public bool AutoPrintOnEnroll
        {
            get
            {
                return _autoPrintOnEnroll;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoPrintOnEnroll);
                _autoPrintOnEnroll = value;
            }
        }

        public bool AutoGenerateOff
        {
            get
            {
                return _autoGenerateOff;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoGenerateOff);
                _autoGenerateOff = value;
            }
        }

        public bool AutoIncrementBadge
        {
            get
            {
                return _autoIncrementBadge;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoIncrementBadge);
                _autoIncrementBadge = value;
            }
        }

        public bool AutoGenerateDecimal
        {
            get
            {
                return _autoGenerateDecimal;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoGenerateDecimal);
                _autoGenerateDecimal = value;
            }
        }

        public bool AutoGenerateHex
        {
            get
            {
                return _autoGenerateHex;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoGenerateHex);
                _autoGenerateHex = value;
            }
        }

        /// <summary>
        /// Min and max are stored and tracked independently; nothing here compares one with the
        /// other.
        /// </summary>
        public int AutoGenerateMin
        {
            get
            {
                return _autoGenerateMin;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoGenerateMin);
                _autoGenerateMin = value;
            }
        }

        public int AutoGenerateMax
        {
            get
            {
                return _autoGenerateMax;
            }
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _autoGenerateMax);
                _autoGenerateMax = value;
            }
        }

        /// <summary>
        /// Starts at 30000 from the constructor; that default is never in the change table, because
        /// it was not set through this setter.
        /// </summary>
        public int XPressEntryServerPort
        {
            get
            {
                return _xPressEntryServerPort;
            }
            // Like the other setters, a different port assigned while not loading is recorded
            // under "XPressEntryServerPort", replacing any earlier entry for that key.
            set
            {
                string sChangedVar = FixMethodName(System.Reflection.MethodInfo.GetCurrentMethod().Name);
                SetChanged(sChangedVar, value, _xPressEntryServerPort);
                _xPressEntryServerPort = value;
            }
        }
    }
}
