using System;
using System.Globalization;

namespace CalreVo.Kernel
{
    public static class DateTimeTools
    {
        private const string FORMAT_ISO = "yyyy-MM-ddTHH:mm:ss.fff";

        /// <summary>The current time as text that fits in a file name.</summary>
        public static string NowToFileNameString()
        {
            return DateTime.Now.ToString("yyyyMMdd_HHmmss_fff", CultureInfo.InvariantCulture);
        }

        public static string DateTimeToISO(DateTime p_Date)
        {
            return p_Date.ToString(FORMAT_ISO, CultureInfo.InvariantCulture);
        }

        public static DateTime ISOToDateTime(string p_Date)
        {
            return DateTime.ParseExact(p_Date, FORMAT_ISO, CultureInfo.InvariantCulture);
        }

        /// <summary>The current time to the second, as a log line prefix.</summary>
        public static string NowInSeconds()
        {
            return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
        }
    }
}
