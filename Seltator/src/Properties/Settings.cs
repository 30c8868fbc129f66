// The library's settings: the login key and its expiry, kept per user, and the service address.
using System;
using System.Configuration;

namespace Seltator.Properties
{
    public sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Every caller shares this one instance, and Synchronized wraps it so that access from
        /// several threads is synchronized.
        /// </summary>
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string key
        {
            get => (string)this["key"];
            set => this["key"] = value;
        }

        /// <summary>
        /// The default is DateTime.MinValue, which is what a never-saved login reads back.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0001-01-01T00:00:00")]
        public DateTime expired
        {
            get => (DateTime)this["expired"];
            set => this["expired"] = value;
        }

        /// <summary>
        /// Application-scoped, so Save does not write it, and a value assigned at run time lasts
        /// only for the process.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("http://localhost:5080/")]
        public string ServiceUrl
        {
            get => (string)this["ServiceUrl"];
            set => this["ServiceUrl"] = value;
        }
    }
}
