// A login: token and expiry, kept in the user settings.
using System;
using Seltator.Properties;

namespace Seltator
{
    public class User
    {
        public string Token { get; set; }
        public DateTime ExpiredDateTime { get; set; }

        /// <summary>
        /// Writes both values into the shared Settings.Default and persists them, so a later Load,
        /// even in a new process, reads the same login.
        /// </summary>
        public void Save()
        {
            Settings.Default.key = Token;
            Settings.Default.expired = ExpiredDateTime;
            Settings.Default.Save();
        }

        /// <summary>
        /// Before any Save, this yields an empty Token and an expiry of DateTime.MinValue, the
        /// settings defaults.
        /// </summary>
        public void Load()
        {
            Token = Settings.Default.key;
            ExpiredDateTime = Settings.Default.expired;
        }
    }
}
