/*
 * Parses, checks and builds license keys made of seven '#'-separated text fields. ParseLiceseKey
 * has to run first to fill the string properties. Validate then runs the checks in a fixed order,
 * stops at the first failure and leaves a resource message in Status. The seventh field is a
 * checksum computed from the other six by weighting character codes by position, so generating and
 * validating share GetEncryptionCode. A node-locked key ties its third field to the motherboard
 * serial, a floating key ties it to the machine's domain name, and whole keys can be
 * Rijndael-encrypted and Base64-encoded, then turned back by Decrypt.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace FenleLia
{
    /// <summary>
    /// Holds one parsed key as plain strings, so every check compares text rather than typed
    /// values.
    /// </summary>
    internal class LicenseController
    {
        internal string Organisation { get; set; }

        internal string LicenseType { get; set; }

        internal string SerialNumber { get; set; }

        internal string ExpirationDate { get; set; }

        internal string ProductType { get; set; }

        internal string NumberOfLicenses { get; set; }

        internal string EncryptionCode { get; set; }

        internal string Status { get; set; }

        /// <summary>
        /// Password given to Rfc2898DeriveBytes to derive the 32-byte cipher key. Despite its name
        /// it plays no part in the IV.
        /// </summary>
        private static readonly string IvPassword;

        private static readonly string SaltPassword;

        /// <summary>
        /// Its ASCII bytes are the CBC initialisation vector, so it must be 16 characters to match
        /// Rijndael's default 128-bit block.
        /// </summary>
        private static readonly string Vector;

        /// <summary>
        /// Limit used by IsViolatingMaximumNumberOfPageObjects: a count of 10 passes and 11
        /// violates.
        /// </summary>
        private static readonly int MaxNumberOfPageObjects;

        static LicenseController()
        {
            IvPassword = "<PASSWORD_PLACEHOLDER>";
            SaltPassword = "<SALT_PLACEHOLDER>";
            Vector = "IV_PLACEHOLDER16";
            MaxNumberOfPageObjects = 10;
        }

        internal enum LicenceTypes
        {
            Nodelocked,
            Floating
        }

        internal enum LicenceProducts
        {
            Developer,
            Tester,
            Trial
        }

        /// <summary>
        /// Splits on '#' and drops empty entries, so an empty field such as 'Org##...' leaves too
        /// few tokens, and a '#' inside a field leaves too many. Both throw. Properties are
        /// assigned only when exactly seven tokens remain, so a failed parse leaves earlier values
        /// untouched.
        /// </summary>
        internal void ParseLiceseKey(string licenseKey)
        {
            if (string.IsNullOrEmpty(licenseKey))
            {
                throw new ArgumentException(Properties.Resources.LicenseViolationUndefinedRegistration);
            }

            var tokens = licenseKey.Split(new[] { "#" }, StringSplitOptions.RemoveEmptyEntries).ToList();

            if (tokens.Count != 7)
            {
                throw new ArgumentException(Properties.Resources.LicenseViolationInvalidRegistrationFormat);
            }

            Organisation = tokens[0];
            LicenseType = tokens[1];
            SerialNumber = tokens[2];
            ExpirationDate = tokens[3];
            ProductType = tokens[4];
            NumberOfLicenses = tokens[5];
            EncryptionCode = tokens[6];
        }

        internal bool Validate()
        {
            return ValidateLicense();
        }

        /// <summary>
        /// License type is checked first so the serial and domain checks can branch on its two
        /// names, and the checksum comes last. The date and count checks parse text and can throw
        /// instead of returning false.
        /// </summary>
        private bool ValidateLicense()
        {
            if (!ValidateLicenseType())
            {
                Status = Properties.Resources.LicenseViolationLicenseType;

                return false;
            }
            if (!ValidateSerialNumber())
            {
                Status = Properties.Resources.LicenseViolationSerialNumber;

                return false;
            }

            if (!ValidateDomainName())
            {
                Status = Properties.Resources.LicenseViolationDomainName;

                return false;
            }
            if (!ValidateExpirationDate())
            {
                Status = Properties.Resources.LicenseViolationExpirationDate;

                return false;
            }
            if (!ValidateProductType())
            {
                Status = Properties.Resources.LicenseViolationProductType;

                return false;
            }
            if (!ValidateNumberOfLicenses())
            {
                Status = Properties.Resources.LicenseViolationNumberOfLicenses;

                return false;
            }

            if (!ValidateEncryptionCode())
            {
                Status = Properties.Resources.LicenseViolationEncryptionCode;

                return false;
            }
            Status = Properties.Resources.LicenseSuccessfullyValidated;

            return true;
        }

        internal bool ValidateLicenseType()
        {
            // Ordinal, case-sensitive comparison against the enum member names, so 'nodelocked'
            // fails.
            if (LicenseType != LicenceTypes.Nodelocked.ToString() && LicenseType != LicenceTypes.Floating.ToString())
            {
                return false;
            }
            return true;
        }

        internal bool ValidateSerialNumber()
        {
            // Floating licenses skip this check. For node-locked ones the serial field must equal
            // the baseboard serial exactly.
            if (LicenseType == LicenceTypes.Nodelocked.ToString())
            {
                var systemSerialNumber = GetSystemSerialNumber();

                if (SerialNumber != systemSerialNumber)
                {
                    return false;
                }
            }
            return true;
        }

        internal bool ValidateDomainName()
        {
            // For floating licenses the same third field holds a domain name instead of a serial.
            if (LicenseType == LicenceTypes.Floating.ToString())
            {
                if (GetSystemDomainName() != SerialNumber)
                {
                    return false;
                }
            }
            return true;
        }

        internal bool ValidateExpirationDate()
        {
            // Parsed with the current culture, so the date text must suit the checking machine's
            // culture. A date without a time means midnight, so the license ends as that day
            // begins.
            var expirationDate = DateTime.Parse(ExpirationDate);

            if (DateTime.Now > expirationDate)
            {
                return false;
            }
            return true;
        }

        internal bool ValidateProductType()
        {
            if (ProductType != LicenceProducts.Developer.ToString() && ProductType != LicenceProducts.Tester.ToString() &&
                ProductType != LicenceProducts.Trial.ToString())
            {
                return false;
            }
            return true;
        }

        internal bool ValidateNumberOfLicenses()
        {
            // Zero or negative counts fail. Non-numeric text throws FormatException, and values
            // beyond int range throw OverflowException.
            if (Int32.Parse(NumberOfLicenses) < 1)
            {
                return false;
            }
            return true;
        }

        internal bool ValidateEncryptionCode()
        {
            // Recomputes the checksum from the six parsed fields and compares its decimal text
            // with the seventh field.
            if (EncryptionCode != GetEncryptionCode(Organisation, LicenseType, SerialNumber, ExpirationDate, ProductType, NumberOfLicenses))
            {
                return false;
            }
            return true;
        }

        internal bool IsProductTypeDeveloper()
        {
            if (ProductType == LicenceProducts.Developer.ToString())
            {
                return true;
            }
            return false;
        }

        internal bool IsProductTypeTester()
        {
            if (ProductType == LicenceProducts.Tester.ToString())
            {
                return true;
            }
            return false;
        }
        
        internal bool IsProductTypeTrial()
        {
            if (ProductType == LicenceProducts.Trial.ToString())
            {
                return true;
            }
            return false;
        }

        internal bool IsViolatingMaximumNumberOfPageObjects(int numberOfPageObjects)
        {
            if (numberOfPageObjects > MaxNumberOfPageObjects)
            {
                return true;
            }
            return false;
        }

        internal string GetExpirationDate()
        {
            return ExpirationDate;
        }

        internal string GetStatus()
        {
            return Status;
        }

        /// <summary>
        /// Builds the '#'-joined key and encrypts it. Decrypt followed by ParseLiceseKey reverses
        /// this.
        /// </summary>
        internal static string GetEncryptedLicense(string organisation, string licenseType, string systemIdentifier, string expirationDate, string productType, string numberOfLicenses)
        {
            var licensKey = GenerateLicenseKey(organisation, licenseType, systemIdentifier, expirationDate, productType, numberOfLicenses);

            return Encrypt(licensKey);
        }

        internal static string GenerateLicenseKey(string organisation, string licenseType, string systemIdentifier, string expirationDate,
            string productType, string numberOfLicenses)
        {
            var encryptionCode = GetEncryptionCode(organisation, licenseType, systemIdentifier, expirationDate, productType, numberOfLicenses);

            return string.Format("{0}#{1}#{2}#{3}#{4}#{5}#{6}", organisation, licenseType, systemIdentifier, expirationDate, productType, numberOfLicenses, encryptionCode);
        }

        internal static string GetEncryptionCode(string organisation, string licenseType, string systemIdentifier, string expirationDate,
            string productType, string numberOfLicenses)
        {
            // The field order must match the token order in ParseLiceseKey, because each field's
            // weight is its position.
            return GetIntergerValueByListOfString(new List<string>
            {
                organisation, licenseType, systemIdentifier, expirationDate, productType, numberOfLicenses
            }).ToString();
        }

        /// <summary>
        /// Sums each token's value times its 1-based position. For example, tokens "A" and "AB"
        /// give 1*65 plus 2*197, which is 459. A null or empty token adds -1 times its position,
        /// and an empty list returns -1. The int sum is unchecked by default, so very long fields
        /// wrap around silently.
        /// </summary>
        internal static int GetIntergerValueByListOfString(List<string> listOfTokens)
        {
            if (listOfTokens == null || listOfTokens.Count == 0)
            {
                return -1;
            }
            var returnValue = 0;

            var tokenCounter = 1;

            foreach (var token in listOfTokens)
            {
                returnValue += tokenCounter++ * (GetIntegerValueByString(token));
            }
            return returnValue;
        }

        /// <summary>
        /// Adds each UTF-16 code unit times its 1-based index. 'AB' gives 65*1 + 66*2 = 197 and
        /// 'BA' gives 66 + 65*2 = 196, so swapping characters changes the result.
        /// </summary>
        internal static int GetIntegerValueByString(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return -1;
            }

            var returnValue = 0;
            var characterCounter = 1;

            foreach (var character in value)
            {
                returnValue += (character * characterCounter++);
            }
            return returnValue;
        }

        /// <summary>
        /// Read from the network configuration on every call, so changing the domain changes the
        /// outcome of floating checks.
        /// </summary>
        internal static string GetSystemDomainName()
        {
            return IPGlobalProperties.GetIPGlobalProperties().DomainName;
        }

        internal static string GetSystemSerialNumber()
        {
            // Returns the SerialNumber of the first Win32_BaseBoard instance. When the query
            // yields none it returns null, which no parsed key can match because parsing drops
            // empty fields.
            var search = new ManagementObjectSearcher("Select * From Win32_BaseBoard");

            foreach (ManagementObject queryObj in search.Get())
            {
                return queryObj["SerialNumber"].ToString();
            }

            return null;
        }

        private static string Encrypt(string stringToEncrypt)
        {
            var stringToEncryptArray = Encoding.UTF8.GetBytes(stringToEncrypt);
            var saltStringBytes = Encoding.ASCII.GetBytes(SaltPassword);

            // Generate password, which will be used to create encryption key
            var passwordDeriver = new Rfc2898DeriveBytes(IvPassword, saltStringBytes);
            // 32 bytes gives a 256-bit key. Decrypt derives the same bytes from the same password,
            // salt and default iteration count.
            var secretKey = passwordDeriver.GetBytes(32);

            byte[] encrypted;

            // Zero padding fills the last 16-byte block with zero bytes instead of recording the
            // length, so Decrypt trims trailing NUL characters afterwards.
            using (var rijndaelManaged = new RijndaelManaged
            {
                Mode = CipherMode.CBC,
                Padding = PaddingMode.Zeros
            })
            {
                var cryptoTransform = rijndaelManaged.CreateEncryptor(secretKey, Encoding.ASCII.GetBytes(Vector));
                using (var memoryStream = new MemoryStream())
                {
                    using (var cryptoStream = new CryptoStream(memoryStream, cryptoTransform, CryptoStreamMode.Write))
                    {
                        cryptoStream.Write(stringToEncryptArray, 0, stringToEncryptArray.Length);
                        cryptoStream.FlushFinalBlock();
                        // Taken after FlushFinalBlock so the padded final block is already in the
                        // memory stream.
                        encrypted = memoryStream.ToArray();
                        cryptoStream.Close();
                    }
                    memoryStream.Close();
                }
            }
            return Convert.ToBase64String(encrypted);
        }

        internal static string Decrypt(string encryptedString)
        {
            // Any failure, such as invalid Base64 or a length that is not a whole number of
            // blocks, returns null instead of throwing.
            try
            {
                byte[] encryptedStringArray = Convert.FromBase64String(encryptedString);
                var saltStringBytes = Encoding.ASCII.GetBytes(SaltPassword);

                // Generate password, which will be used to create encryption key
                var passwordDeriver = new Rfc2898DeriveBytes(IvPassword, saltStringBytes);
                var secretKey = passwordDeriver.GetBytes(32);

                // No padding is removed while decrypting. The zero bytes added by Encrypt pass
                // through and are trimmed after decoding.
                var rijndaelManaged = new RijndaelManaged
                {
                    Mode = CipherMode.CBC,
                    Padding = PaddingMode.None
                };

                var cryptoTransform = rijndaelManaged.CreateDecryptor(secretKey, Encoding.ASCII.GetBytes(Vector));
                var memoryStream = new MemoryStream(encryptedStringArray);
                var cryptoStream = new CryptoStream(memoryStream, cryptoTransform, CryptoStreamMode.Read);
                // The ciphertext length bounds the plaintext length, because zero padding only
                // ever adds bytes.
                var plainTextBytes = new byte[encryptedStringArray.Length];

                int decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length);

                memoryStream.Close();
                cryptoStream.Close();

                // Trimming also removes any NUL characters that genuinely ended the original text.
                return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount).TrimEnd("\0".ToCharArray());
            }
            catch { return null; }
        }
    }
}
