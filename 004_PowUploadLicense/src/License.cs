/*
 * Keeps a trial period and checks serial keys, both stored as digit strings that hide a date. code
 * encodes today's date as a number interleaved with random filler digits. WriteToRegistry stores
 * that string under the local machine hive, and CountDays reads it back through Decode to measure
 * the elapsed days. IsValidSerial runs the same Decode with 699 as the divisor instead of 536.
 * Every failure along these paths ends as -1, 0, null or false rather than an exception.
 */
using Microsoft.Win32;
using System;

namespace PowUploadLicense
{
    public class License
    {
        /// <summary>
        /// CountDays gives the elapsed days or -1. Values from 0 to 30 become 30 minus that count,
        /// so 10 elapsed gives 20, while -1 or anything above 30 gives 0.
        /// </summary>
        public static int DaysRemaining
        {
            get
            {
                int i = CountDays();
                if ((i >= 0) && (i <= Constants.TRIALDAYSCOUNT)) return Constants.TRIALDAYSCOUNT - i;
                return 0;
            }
        }

        /// <summary>
        /// Returns the whole days elapsed since the stored date, 0 for a date in the future, and -1
        /// when the key, the value or its decoding is missing or fails.
        /// </summary>
        private static int CountDays()
        {
            string value = "0";
            DateTime now = DateTime.Now;
            string s = "";
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey(Constants.TrialRegistryKey);
                if (key != null)
                {
                    // A value that is not a string makes the cast throw, and the catch turns that
                    // into -1.
                    value = (string)key.GetValue(Constants.TrialRegistryValueName);
                    if (value == null) return -1;
                    // Decode returns ddMMyyyy, so the slices below are day, month and year; if it
                    // returns null, Substring throws and the result is -1.
                    s = Decode(value, false);
                    now = new DateTime(Convert.ToInt32(s.Substring(4, 4)), Convert.ToInt32(s.Substring(2, 2)), Convert.ToInt32(s.Substring(0, 2)));
                    TimeSpan t = DateTime.Now.Subtract(now);
                    // The int cast cuts off fractional days, so 1.9 days counts as 1.
                    if (t.TotalDays >= 0) return (int)t.TotalDays;
                    return 0;
                }
                else return -1;
            }
            catch { return -1; }
        }

        /// <summary>
        /// Writing happens only in the catch: a missing key makes OpenSubKey return null and
        /// GetValue throw, and that leads to creating the key. An existing key, with or without the
        /// value, is left untouched.
        /// </summary>
        internal static void WriteToRegistry()
        {
            string value;
            DateTime now = DateTime.Now;
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey(Constants.TrialRegistryKey);
                value = (string)key.GetValue(Constants.TrialRegistryValueName);
            }
            catch (Exception)
            {
                try
                {
                    string s2;
                    s2 = code();
                    RegistryKey key = Registry.LocalMachine.CreateSubKey(Constants.TrialRegistryKey);
                    key.SetValue(Constants.TrialRegistryValueName, s2);
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// A key is valid when Decode, using the 699 divisor, yields a date string whose day, month
        /// and year slices parse again.
        /// </summary>
        internal static bool IsValidSerial(string key)
        {
            string s = "";
            s = Decode(key, true);
            if (s == null) return false;
            else
            {
                try
                {
                    DateTime now = new DateTime(Convert.ToInt32(s.Substring(4, 4)), Convert.ToInt32(s.Substring(2, 2)), Convert.ToInt32(s.Substring(0, 2)));
                }
                catch
                {
                    return false;
                }
                return true;
            }
        }

        internal static string code()
        {
            DateTime now = DateTime.Now;
            // Packs the date into one number, day + month × 32 + (year − 2005) × 536, and then
            // multiplies by 536 again; Decode with flag false reverses these steps.
            string day = Convert.ToString((now.Day + now.Month * 32 + (now.Year - 2005) * 536) * 536);
            string s = "";
            int od = 0;
            System.Random r = new System.Random();
            for (int i = 1; i <= day.Length; i++)
            {
                // Next(1, 3) yields 1 or 2 and Next(1, 9) yields 1 to 8, so each real digit is
                // preceded by a count digit and that many filler digits.
                od = r.Next(1, 3);
                s += od.ToString();
                for (int j = 1; j <= od; j++)
                    s += r.Next(1, 9).ToString();
                s += day.Substring(i - 1, 1);
            }
            return s;
        }

        /// <summary>
        /// Reads the string in groups: a count digit, that many skipped digits, then one kept
        /// digit, until the end is reached exactly; 1732486 keeps 3, then 6, giving 36. The kept
        /// number must divide by 536 (flag false) or 699 (flag true), and the quotient is split
        /// into year, month and day. Any overrun or parse failure ends in null.
        /// </summary>
        internal static string Decode(string key, bool flag)
        {
            if ((key == null) || (key == "")) return null;
            else
            {
                string sss = "", sd = "";
                long h;
                int i = 0;
                bool ex = false;
                try
                {
                    while (!ex)
                    {
                        sd = key.Substring(i, 1);
                        i += Convert.ToInt32(sd) + 1;
                        sss += key.Substring(i, 1);
                        i++;
                        if (i == key.Length) ex = true;
                    }
                    h = Convert.ToInt32(sss);
                    if (!flag)
                    {
                        if ((h % 536) != 0) return null;
                        else h /= 536;
                    }
                    else
                    {
                        if ((h % 699) != 0) return null;
                        else h /= 699;
                    }

                    int year;
                    if (!flag)
                    {
                        // The first division removed the outer factor, and this one recovers the
                        // year, because day + month × 32 stays below the divisor (at most 31 + 12
                        // × 32 = 415).
                        year = (int)(h / 536) + 2005;
                        h -= (year - 2005) * 536;
                    }
                    else
                    {
                        year = (int)(h / 699) + 2005;
                        h -= (year - 2005) * 699;
                    }
                    // The remainder is month × 32 + day, so 100 gives month 3 and day 4.
                    int month = (int)(h / 32); h -= month * 32; int day = (int)h;
                    if (day > 31) return null;
                    if (month > 12) return null;
                    if ((year < 2000) || (year > 2050)) return null;
                    // Day or month 0, or a day past the end of the month, makes the constructor
                    // throw, which also ends in null.
                    return new DateTime(year, month, day).ToString("ddMMyyyy");
                }
                catch
                {
                    return null;
                }
            }

        }
    }
}
