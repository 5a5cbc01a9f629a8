using System;
using System.Globalization;
using System.Linq;

namespace Renroria.Web.Randomizer
{
    /// <summary>
    /// Random test data for generated tests. Every value is pasted into a C# string literal, so
    /// none holds a quote or a backslash.
    /// </summary>
    public static class GenericRandomizer
    {
        private static readonly Random random = new Random();
        private const string Letters = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ";
        private const string Digits = "0123456789";

        public static string GenerateRandomString(int length)
        {
            return GenerateRandomCharacters(Letters, length);
        }

        /// <summary>
        /// One of the ';'-separated options, or "" when there are none.
        /// </summary>
        public static string GenerateRandomStringByOptions(string options)
        {
            var listOfOptions = (options ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            return listOfOptions.Length == 0 ? "" : listOfOptions[random.Next(listOfOptions.Length)];
        }

        public static bool GenerateRandomBoolean()
        {
            return random.Next(2) == 1;
        }

        /// <summary>
        /// A file name of the given number of letters with a .txt extension.
        /// </summary>
        public static string GenerateRandomFilePath(int length)
        {
            return GenerateRandomString(length) + ".txt";
        }

        public static string GenerateRandomStringOfDigits(int count)
        {
            return GenerateRandomCharacters(Digits, count);
        }

        /// <summary>
        /// A date within a year from today, as typed into a date box: MM/dd/yyyy.
        /// </summary>
        public static string GenerateRandomDate()
        {
            return DateTime.Today.AddDays(random.Next(365)).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A time of day as typed into a time box: hh:mm AM or PM.
        /// </summary>
        public static string GenerateRandomTime()
        {
            return DateTime.Today.AddMinutes(random.Next(24 * 60)).ToString("hh:mm tt", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// An address whose name and domain have the given number of letters.
        /// </summary>
        public static string GenerateRandomEmail(int length)
        {
            return GenerateRandomString(length) + "@" + GenerateRandomString(length) + ".com";
        }

        /// <summary>
        /// An address whose host name has the given number of letters.
        /// </summary>
        public static string GenerateRandomUrl(int length)
        {
            return "http://www." + GenerateRandomString(length) + ".com";
        }

        private static string GenerateRandomCharacters(string characters, int length)
        {
            return new string(Enumerable.Range(0, Math.Max(length, 0)).Select(i => characters[random.Next(characters.Length)]).ToArray());
        }
    }
}
