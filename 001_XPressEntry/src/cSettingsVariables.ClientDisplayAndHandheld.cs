using System;
using System.Reflection;


namespace XPressEntry
{
	public partial class cSettingsVariables
	{
		/// <summary>
		/// Any int is accepted, and zero or a negative value is reported and stored as given.
		/// </summary>
		public int ISendEmailIfNotSeen
		{
			get
			{
				return this._iSendEmailIfNotSeen;
			}
			set
			{
				// Here the reflected accessor name is set_ISendEmailIfNotSeen, and because the key
				// comes from that name, a renamed property reports under a new key.
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				// Called while the field still holds the old value. If SetChanged throws, the
				// assignment below is skipped and the old value stays.
				this.SetChanged(objectName, value, this._iSendEmailIfNotSeen);
				this._iSendEmailIfNotSeen = value;
			}
		}

		/// <summary>
		/// Folder paths are stored as raw strings. The setter does not check that the folder exists
		/// and does not normalize the path, and it accepts null.
		/// </summary>
		public string DataManagerFolder
		{
			get
			{
				return this._dataManagerFolder;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._dataManagerFolder);
				this._dataManagerFolder = value;
			}
		}

		public string UpdatedDefaultReportLocation
		{
			get
			{
				return this._updatedDefaultReportLocation;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._updatedDefaultReportLocation);
				this._updatedDefaultReportLocation = value;
			}
		}

		public string UpdatedDefaultReportFilesLocation
		{
			get
			{
				return this._updatedDefaultReportFilesLocation;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._updatedDefaultReportFilesLocation);
				this._updatedDefaultReportFilesLocation = value;
			}
		}

		/// <summary>
		/// ThumbnailQuality and ThumbnailSize are independent ints with no range check, so 0 or
		/// 1000 is stored just as given.
		/// </summary>
		public int ThumbnailQuality
		{
			get
			{
				return this._thumbnailQuality;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._thumbnailQuality);
				this._thumbnailQuality = value;
			}
		}

		public int ThumbnailSize
		{
			get
			{
				return this._thumbnailSize;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._thumbnailSize);
				this._thumbnailSize = value;
			}
		}

		/// <summary>
		/// Each handheld setup value is its own property, so setting the device count does not
		/// touch the prefix, the auto-create flag, the reader profile or the expiry.
		/// </summary>
		public int HandheldSetupNumberDevices
		{
			get
			{
				return this._handheldSetupNumberDevices;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._handheldSetupNumberDevices);
				this._handheldSetupNumberDevices = value;
			}
		}

		public string HandheldSetupPrefixName
		{
			get
			{
				return this._handheldSetupPrefixName;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._handheldSetupPrefixName);
				this._handheldSetupPrefixName = value;
			}
		}

		public bool HandheldSetupAutoCreateDoors
		{
			get
			{
				return this._handheldSetupAutoCreateDoors;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._handheldSetupAutoCreateDoors);
				this._handheldSetupAutoCreateDoors = value;
			}
		}

		/// <summary>
		/// A DateTime setting. The setter accepts any value, DateTime.MinValue or a date already
		/// past included, and compares nothing itself.
		/// </summary>
		public DateTime HandheldSetupRegistrationExpires
		{
			get
			{
				return this._handheldSetupRegistrationExpires;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._handheldSetupRegistrationExpires);
				this._handheldSetupRegistrationExpires = value;
			}
		}

		public int HandheldSetupReaderProfileID
		{
			get
			{
				return this._handheldSetupReaderProfileID;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._handheldSetupReaderProfileID);
				this._handheldSetupReaderProfileID = value;
			}
		}

		/// <summary>
		/// The host name text is stored without validation or trimming.
		/// </summary>
		public string ServerHostName
		{
			get
			{
				return this._serverHostName;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._serverHostName);
				this._serverHostName = value;
			}
		}

		/// <summary>
		/// A plain bool, and its setter calls SetChanged whether or not the value actually changes.
		/// </summary>
		public bool DisableLessSecureRegistration
		{
			get
			{
				return this._disableLessSecureRegistration;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._disableLessSecureRegistration);
				this._disableLessSecureRegistration = value;
			}
		}

		/// <summary>
		/// Each Show flag has its own field and key, and nothing here ties them together, so
		/// turning ShowMaps on leaves ShowMusterSites as it was.
		/// </summary>
		public bool ShowReaderMerging
		{
			get
			{
				return this._showReaderMerging;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showReaderMerging);
				this._showReaderMerging = value;
			}
		}

		public bool ShowIDScanOptions
		{
			get
			{
				return this._showIDScanOptions;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showIDScanOptions);
				this._showIDScanOptions = value;
			}
		}

		public bool ShowReaderTimezones
		{
			get
			{
				return this._showReaderTimezones;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showReaderTimezones);
				this._showReaderTimezones = value;
			}
		}

		public bool ShowRFID
		{
			get
			{
				return this._showRFID;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showRFID);
				this._showRFID = value;
			}
		}

		public bool ShowTimezones
		{
			get
			{
				return this._showTimezones;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showTimezones);
				this._showTimezones = value;
			}
		}

		public bool ShowHolidays
		{
			get
			{
				return this._showHolidays;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showHolidays);
				this._showHolidays = value;
			}
		}

		public bool ShowPreRegistration
		{
			get
			{
				return this._showPreRegistration;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showPreRegistration);
				this._showPreRegistration = value;
			}
		}

		public bool ShowBadgeLayouts
		{
			get
			{
				return this._showBadgeLayouts;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showBadgeLayouts);
				this._showBadgeLayouts = value;
			}
		}

		public bool ShowMusterSites
		{
			get
			{
				return this._showMusterSites;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showMusterSites);
				this._showMusterSites = value;
			}
		}

		public bool ShowMaps
		{
			get
			{
				return this._showMaps;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._showMaps);
				this._showMaps = value;
			}
		}

		public bool OnlyShowUsersToNonAdmin
		{
			get
			{
				return this._onlyShowUsersToNonAdmin;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._onlyShowUsersToNonAdmin);
				this._onlyShowUsersToNonAdmin = value;
			}
		}

		/// <summary>
		/// The format string is not tried against a date when it is set, so an invalid pattern is
		/// stored as given.
		/// </summary>
		public string TimestampDisplayFormat
		{
			get
			{
				return this._timestampDisplayFormat;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._timestampDisplayFormat);
				this._timestampDisplayFormat = value;
			}
		}

		/// <summary>
		/// Unlike most fields in this part, the backing field begins with a capital letter, but the
		/// key still comes from the accessor name set_ShowAndSortByLastReaderScan, not from the
		/// field.
		/// </summary>
		public bool ShowAndSortByLastReaderScan
		{
			get
			{
				return this._ShowAndSortByLastReaderScan;
			}
			set
			{
				string objectName = FixMethodName(MethodBase.GetCurrentMethod().Name);
				this.SetChanged(objectName, value, this._ShowAndSortByLastReaderScan);
				this._ShowAndSortByLastReaderScan = value;
			}
		}
	}
}
