using System.Xml.Serialization;

namespace XPressEntry
{
    public partial class cSettingsVariables
    {
        /// <summary>
        /// Getter and setter touch only _xPressEntryServerSSLPort, and no range check is made, so
        /// any int, including zero or a negative number, is reported and stored as given.
        /// </summary>
        public int XPressEntryServerSSLPort
        {
            get
            {
                return _xPressEntryServerSSLPort;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                // This runs before the assignment so that the third argument is still the old
                // value: with old 443 and new 8443, SetChanged gets 8443 and 443, while assigning
                // first would hand it 8443 twice.
                SetChanged(strKey, value, this._xPressEntryServerSSLPort);
                _xPressEntryServerSSLPort = value;
            }
        }

        /// <summary>
        /// Same pattern, with the key built from set_WebSocketPushInterval. The setter never
        /// compares the values itself, so assigning an equal value still calls SetChanged and
        /// reassigns the field.
        /// </summary>
        public int WebSocketPushInterval
        {
            get
            {
                return _WebSocketPushInterval;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._WebSocketPushInterval);
                _WebSocketPushInterval = value;
            }
        }

        /// <summary>
        /// A string setting. The setter neither checks nor trims the text, so null or empty text
        /// goes to SetChanged and is stored as it is.
        /// </summary>
        public string SSLCertThumbprint
        {
            get
            {
                return _SSLCertThumbprint;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._SSLCertThumbprint);
                _SSLCertThumbprint = value;
            }
        }

        public bool WebSocketSSL
        {
            get
            {
                return _WebSocketSSL;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._WebSocketSSL);
                _WebSocketSSL = value;
            }
        }

        /// <summary>
        /// SSLEnabled, WebSocketSSL and AllowHTTPWhileSSL each have their own field and key, and
        /// setting one of them neither changes nor checks the others in these accessors.
        /// </summary>
        public bool SSLEnabled
        {
            get
            {
                return _sSLEnabled;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._sSLEnabled);
                _sSLEnabled = value;
            }
        }

        public bool AllowHTTPWhileSSL
        {
            get
            {
                return _allowHTTPWhileSSL;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._allowHTTPWhileSSL);
                _allowHTTPWhileSSL = value;
            }
        }

        public bool UseLegacyHTTPServer
        {
            get
            {
                return _UseLegacyHTTPServer;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._UseLegacyHTTPServer);
                _UseLegacyHTTPServer = value;
            }
        }

        public int WebOccupancyPort
        {
            get
            {
                return _webOccupancyPort;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._webOccupancyPort);
                _webOccupancyPort = value;
            }
        }

        /// <summary>
        /// Kept as one string, and nothing in this setter splits, parses or validates it.
        /// </summary>
        public string UserFieldsNotToSync
        {
            get
            {
                return _userFieldsNotToSync;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._userFieldsNotToSync);
                _userFieldsNotToSync = value;
            }
        }

        /// <summary>
        /// Limit and IPagination are separate ints with no relation enforced between them, and each
        /// setter reports only its own old and new value.
        /// </summary>
        public int Limit
        {
            get
            {
                return _limit;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._limit);
                _limit = value;
            }
        }

        public int IPagination
        {
            get
            {
                return _iPagination;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iPagination);
                _iPagination = value;
            }
        }

        public bool BUseExpirationDTP
        {
            get
            {
                return _bUseExpirationDTP;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._bUseExpirationDTP);
                _bUseExpirationDTP = value;
            }
        }

        /// <summary>
        /// Each log level property has its own field and key (set_ILogLevelDataManager,
        /// set_ILogLevelDesktop and so on), and no range of levels is enforced when one is set.
        /// </summary>
        public int ILogLevelDataManager
        {
            get
            {
                return _iLogLevelDataManager;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iLogLevelDataManager);
                _iLogLevelDataManager = value;
            }
        }

        public int ILogLevelDesktop
        {
            get
            {
                return _iLogLevelDesktop;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iLogLevelDesktop);
                _iLogLevelDesktop = value;
            }
        }

        public int ILogLevelRFID
        {
            get
            {
                return _iLogLevelRFID;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iLogLevelRFID);
                _iLogLevelRFID = value;
            }
        }

        public int ILogLevelService
        {
            get
            {
                return _iLogLevelService;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iLogLevelService);
                _iLogLevelService = value;
            }
        }

        public int ILogLevelHandheld
        {
            get
            {
                return _iLogLevelHandheld;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._iLogLevelHandheld);
                _iLogLevelHandheld = value;
            }
        }

        /// <summary>
        /// Held as text, not as a DateTime, so whatever string is assigned is reported and stored
        /// without being parsed.
        /// </summary>
        public string LastXPEActivity
        {
            get
            {
                return _lastXPEActivity;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._lastXPEActivity);
                _lastXPEActivity = value;
            }
        }

        public bool SyncDataManagerActivities
        {
            get
            {
                return _syncDataManagerActivities;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._syncDataManagerActivities);
                _syncDataManagerActivities = value;
            }
        }

        /// <summary>
        /// UpdateUserCurrentZoneOnVerify and AutoExitWithoutBadgeActivity are plain bools, and
        /// their setters store true or false without looking at ExitUserAfterTime or
        /// AutoExitBadgeTypeIDs.
        /// </summary>
        public bool UpdateUserCurrentZoneOnVerify
        {
            get
            {
                return _updateUserCurrentZoneOnVerify;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._updateUserCurrentZoneOnVerify);
                _updateUserCurrentZoneOnVerify = value;
            }
        }

        /// <summary>
        /// A decimal setting, passed to SetChanged as its new and old decimal values. No minimum is
        /// checked, so 0 or a negative value is stored.
        /// </summary>
        public decimal ExitUserAfterTime
        {
            get
            {
                return _exitUserAfterTime;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._exitUserAfterTime);
                _exitUserAfterTime = value;
            }
        }

        public bool AutoExitWithoutBadgeActivity
        {
            get
            {
                return _autoExitWithoutBadgeActivity;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._autoExitWithoutBadgeActivity);
                _autoExitWithoutBadgeActivity = value;
            }
        }

        /// <summary>
        /// A single string of IDs whose format the setter does not check, so a malformed list is
        /// stored as given.
        /// </summary>
        public string AutoExitBadgeTypeIDs
        {
            get
            {
                return _autoExitBadgeTypeIDs;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._autoExitBadgeTypeIDs);
                _autoExitBadgeTypeIDs = value;
            }
        }

        public string MainAppFunction
        {
            get
            {
                return _mainAppFunction;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._mainAppFunction);
                _mainAppFunction = value;
            }
        }

        public bool RequireAdminToAddEdit
        {
            get
            {
                return _requireAdminToAddEdit;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._requireAdminToAddEdit);
                _requireAdminToAddEdit = value;
            }
        }

        /// <summary>
        /// As in every setter here, the field is assigned only after SetChanged returns, so if
        /// SetChanged throws, the old server value stays in place.
        /// </summary>
        public string ODSServer
        {
            get
            {
                return _oDSServer;
            }

            set
            {
                string strKey = FixMethodName(System.Reflection.MethodBase.GetCurrentMethod().Name);
                SetChanged(strKey, value, this._oDSServer);
                _oDSServer = value;
            }
        }
    }
}
