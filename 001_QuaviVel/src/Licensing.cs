using System;
using System.Globalization;
using System.Reflection;

namespace QuaviVel
{
    /// <summary>
    /// Offline check of a licence key, by the key rules the setup and the monitor provider use. A
    /// key is 29 characters; each rule reads fixed positions of it.
    /// </summary>
    internal static class Licensing
    {
        /// <summary>
        /// True only when every rule holds: company checksum, product code, licence type (with an
        /// expiry date still ahead for a dated key), company filter and version. A missing or
        /// short key is invalid.
        /// </summary>
        public static bool ParseLicenseKey(ref string licenseKey, ref string companyName)
        {
            try
            {
                string k = licenseKey;
                // Company: the digits at 27, 26, 4 and 3, read as one number, equal the sum of
                // the character codes of the company name.
                int total = 0;
                foreach (char c in companyName) total += c;
                string number = "";
                foreach (int i in new[] { 27, 26, 4, 3 })
                    if (char.IsDigit(k[i])) number += k[i];
                if (number.Length == 0 || Convert.ToInt32(number) != total) return false;

                // Product code.
                string product = k.Substring(14, 1);
                if (product != "E" && product != "S") return false;

                // Licence type: F is a full licence, D a dated one whose expiry lies ahead. The
                // date is month letter A-L at 28, day digits at 20 and 1, year 20 + digits at 12
                // and 10.
                string type = k.Substring(21, 1);
                if (type == "D")
                {
                    int month = "ABCDEFGHIJKL".IndexOf(k[28]) + 1;
                    DateTime expiry;
                    if (month == 0 || !DateTime.TryParseExact(month.ToString("00") + "/" + k[20] + k[1] + "/20" + k[12] + k[10],
                            "MM/dd/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out expiry) || expiry <= DateTime.Now)
                        return false;
                }
                else if (type != "F") return false;

                // Company filter: a key marked Y at 7 names its filter by the digit at 15.
                if (k[7] == 'Y' && !char.IsDigit(k[15])) return false;

                // Version: product E carries the program's major version, others a 3.
                string version = char.IsDigit(k[25]) ? k.Substring(25, 1) : "";
                string required = product == "E" ? Assembly.GetExecutingAssembly().GetName().Version.ToString().Substring(0, 1) : "3";
                return version == required;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
