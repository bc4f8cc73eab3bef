using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using Microsoft.Win32;
using Microsoft.Win32.SafeHandles;
using System.Linq;

namespace BellaLin.Framework.Net5.Settings
{
    /// <summary>
    /// Provides a base class for settings that are persisted in the Windows registry
    /// </summary>
    public abstract class RegistryBasedSettingsService : SettingsService<string>
    {
        public const string DefaultProfile = "Default";
        private readonly string _companyName;
        private readonly string _programName;
        private readonly string _sectionName;

        protected const string OptionsSection = "Options";

        protected const string SoftwareSection = "Software";

        public const string CompanyNameSection = "BellaLin BV";

        private static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
        private static readonly ILoggingService Logger = LoggingProvider.GetClassLogger(typeof(RegistryBasedSettingsService));

        /// <summary>
        /// The base constructor already receives true; the property is virtual, so subclasses may
        /// still change it.
        /// </summary>
        protected RegistryBasedSettingsService(string companyName, string programName, string sectionName) : base(persistInmediately: true)
        {
            this._programName = programName;
            this._companyName = companyName;
            this._sectionName = sectionName;
            this.PersistInmediately = true;
        }

        public string CompanyName
        {
            get { return this._companyName; }
        }

        protected string ProgramName
        {
            get { return this._programName; }
        }

        public string SectionName
        {
            get { return this._sectionName; }
        }

        /// <summary>
        /// Read a settings from the accociated profile
        /// </summary>
        /// <param name="key"></param>
        /// <param name="defaultValue"></param>
        /// <param name="profileName"></param>
        /// <returns></returns>
        protected override object GetSetting(string key, object defaultValue = null, string profileName = null)
        {
            var sectionPath = CreateFullSectionPath(profileName);
            // OpenSubKey opens the key read-only and returns null when it does not exist. A
            // missing key and a missing value both give defaultValue.
            var sectionKey = Registry.CurrentUser.OpenSubKey(sectionPath);

            if (sectionKey is null)
            {
                return defaultValue;
            }

            return sectionKey.GetValue(key, defaultValue);
        }


        /// <summary>
        /// Reads the same section path under HKEY_LOCAL_MACHINE instead of the current user's hive.
        /// </summary>
        protected object GetHKLMSetting(string key, object defaultValue = null, string profileName = null)
        {
            var sectionPath = CreateFullSectionPath(profileName);
            var sectionKey = Registry.LocalMachine.OpenSubKey(sectionPath);

            if (sectionKey is null)
            {
                return defaultValue;
            }

            return sectionKey.GetValue(key, defaultValue);
        }

        /// <summary>
        /// Save a settings to the accociated profile
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        /// <param name="profileName"></param>
        /// <returns></returns>
        protected override void SaveSetting(string key, object value, string profileName)
        {
            // RegistryKey.SetValue rejects null, so a null value is dropped and any stored value
            // stays as it was.
            if (value == null)
            {
                return;
            }

            var sectionPath = CreateFullSectionPath(profileName);
            // CreateSubKey creates every missing key along the path, or opens the existing one for
            // writing.
            var sectionKey = Registry.CurrentUser.CreateSubKey(sectionPath, RegistryKeyPermissionCheck.ReadWriteSubTree);

            sectionKey.SetValue(key, value);
        }

        protected virtual string CreateSectionPath()
        {
            // Yields "Software\BellaLin BV\<ProgramName>\<SectionName>". The company part always
            // comes from the CompanyNameSection constant, not from the CompanyName passed to the
            // constructor.
            var rootFormat = "{0}\\{1}\\{2}\\{3}";

            var path = string.Format(rootFormat, SoftwareSection, CompanyNameSection, ProgramName, SectionName);

            return path;
        }

        protected virtual string CreateFullSectionPath(string profileName)
        {
            string sectionPath = CreateSectionPath();

            // A null profile becomes empty, so the path then ends in the two separators only.
            profileName = profileName ?? string.Empty;

            // The format adds one separator and the prefix adds a second. With the path above and
            // profile "Default", the result is "Software\BellaLin BV\App\Options\\Default".
            var path = string.Format("{0}\\{1}", sectionPath, @"\" + profileName);

            return path;
        }
    }
}
