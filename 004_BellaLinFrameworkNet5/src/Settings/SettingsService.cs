/*
 * Typed get and save helpers built over two abstract primitives, GetSetting and SaveSetting, which
 * a subclass implements against its store. Each getter passes its default down to GetSetting and
 * converts whatever comes back. Each saver forwards to SaveSetting, with strings and integers
 * normalized first.
 */
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using Microsoft.VisualBasic;
using System;

namespace BellaLin.Framework.Net5.Settings
{
    public abstract class SettingsService<TKey>
    {
        private static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
        private static readonly ILoggingService Logger = LoggingProvider.GetClassLogger(typeof(SettingsService<TKey>));

        protected abstract object GetSetting(string key, object defaultValue = null, string profileName = null);

        protected abstract void SaveSetting(string key, object value, string profileName);


        public abstract void Load();

        public abstract void Persist();

        protected SettingsService(bool persistInmediately = true)
        {
            this.PersistInmediately = persistInmediately;
        }

        protected virtual bool GetBooleanSetting(string key, bool defaultValue = false, string profileName = null)
        {
            // Convert.ToBoolean accepts a bool or the strings "True" and "False" in any case. Any
            // other string throws FormatException, which is not caught here.
            return Convert.ToBoolean(GetSetting(key, defaultValue, profileName));
        }

        protected virtual void SaveBooleanSetting(string key, bool value, string profileName = null)
        {
            SaveSetting(key, value, profileName);
        }

        protected virtual string GetStringSetting(string key, string defaultValue = "", string profileName = null)
        {
            // The cast throws InvalidCastException if the store returns a value that is not a
            // string.
            string userValue = (string)GetSetting(key, defaultValue, profileName);

            return userValue.IsNullOrEmpty() ? defaultValue : userValue;
        }

        protected virtual void SaveStringSetting(string key, string value, string profileName = null)
        {
            value = value ?? "";
            SaveSetting(key, value, profileName);
        }

        protected virtual long GetIntegerSetting(string key, long defaultValue = 0, string profileName = null)
        {
            // Convert.ToInt64 parses text such as "42" but throws FormatException on "abc", so a
            // bad stored value comes out as an exception, not the default.
            long numericValue = Convert.ToInt64(GetSetting(key, defaultValue, profileName));
            return Information.IsNumeric(numericValue) == false
                ? defaultValue
                : numericValue;
        }

        protected virtual T GetEnumSetting<T>(string key, T defaultValue = default(T), string profileName = null) where T : Enum
        {
            try
            {
                // The default goes down as its name, so a missing setting parses back to
                // defaultValue. A stored name that is not a member (Parse is case-sensitive), or a
                // value that is not a string, throws; the error is logged and defaultValue is
                // returned.
                return (T)Enum.Parse(typeof(T), (string)GetSetting(key, defaultValue.ToString(), profileName));
            }
            catch (Exception ex)
            {
                ErrorLogger.Error(ex);
                return defaultValue;
            }
        }

        protected virtual void SaveIntegerSetting(string key, long value, string profileName = null)
        {
            // Stored as decimal text, so 42 becomes "42", which GetIntegerSetting converts back.
            SaveSetting(key, value.ToString(), profileName);
        }

        protected virtual void SaveEnumSetting<T>(string key, T value, string profileName = null)
            where T : Enum

        {
            SaveSetting(key, value, profileName);
        }

        public virtual bool PersistInmediately { get; set; }
    }
}
