#region Information
// Class:   FenleLia.Utilities.NunitTestUtilities
#endregion
namespace FenleLia.Utilities
{
    #region Using directives
    using System.Text.RegularExpressions;
    #endregion

    /// <summary>
    /// A class for handling nunit tests.
    /// </summary>
    public static class NunitTestUtilities
    {
        #region Public methods
        /// <summary>
        /// A function to determine if a given string represents a Nunit test class.
        /// </summary>
        /// <param name="file">The source code string to search for Nunit test attributes</param>
        /// <returns>True if the string contains Nunit test attributes, false otherwise.</returns>
        public static bool IsNunitTestClass(string file)
        {
            // Null or empty text is treated as not a test class, never as an error.
            if (string.IsNullOrEmpty(file) == true)
                return false;

            // Anchored with Multiline, so the using line must start a line with no indentation.
            var patternUsingNunit = @"^using NUnit\.Framework;";
            // Also matches [TestCase], [TestFixture] and similar attributes.
            var patterTestAttribute = @"\[Test.*?\]";

            // Both patterns must match; either alone returns false.
            if (Regex.IsMatch(file, patternUsingNunit, RegexOptions.Multiline) == true)
                if (Regex.IsMatch(file, patterTestAttribute, RegexOptions.Multiline) == true)
                    return true;

            return false;
        }

        /// <summary>
        /// A function to get the last namespace from a given source code string.
        /// </summary>
        /// <param name="file">The source code string to search for a namespace.</param>
        /// <returns>A string containing the namespace from the source code string, null otherwise.</returns>
        public static string GetLastTestNamspace(string file)
        {
            if (string.IsNullOrEmpty(file) == true)
                return null;

            // Captures the rest of the line, so "namespace A.B {" gives "A.B {"; Trim removes only
            // surrounding spaces.
            var pattern = @"namespace (.*)";
            var matches = Regex.Matches(file, pattern, RegexOptions.Multiline);

            if (matches.Count > 0)
            {
                // The last match wins when several namespaces appear, including ones in comments
                // or strings.
                return matches[matches.Count - 1].Groups[1].Value.Trim();
            }

            return null;
        }

        /// <summary>
        /// A function to get the last category in a given source code string.
        /// </summary>
        /// <param name="file">The source code string to search for a category.</param>
        /// <returns>A string containing the category from the source code.</returns>
        public static string GetLastTestCategory(string file)
        {
            if (string.IsNullOrEmpty(file) == true)
                return null;

            // Greedy capture: two categories on one line return the text spanning both.
            var pattern = @"\[Category\(""(.*)""\)\]";
            var matches = Regex.Matches(file, pattern, RegexOptions.Multiline);

            if (matches.Count > 0)
            {
                // Only the last category in the file is returned.
                return matches[matches.Count - 1].Groups[1].Value;
            }

            return null;
        }

        /// <summary>
        /// A function to return the test class declared in a given source code string.
        /// </summary>
        /// <param name="file">The source code string to search for a test class.</param>
        /// <returns>A string containing the test class from the source code string.</returns>
        public static string GetTestClassName(string file)
        {
            if (string.IsNullOrEmpty(file) == true)
                return null;

            // Takes the first class found, stopping at a colon, whitespace or generic bracket, so
            // "class Foo<T>" gives "Foo".
            var pattern = @"class ([^:\s<]+)";

            // Matches inside words and comments too, for example "subclass X".
            if (Regex.IsMatch(file, pattern, RegexOptions.Multiline) == true)
                return Regex.Match(file, pattern, RegexOptions.Multiline).Groups[1].Value;

            return null;
        }

        /// <summary>
        /// A function to get the number of tests in a given source code string.
        /// </summary>
        /// <param name="file">The source code string to search tests in.</param>
        /// <returns>The number of tests found.</returns>
        public static int GetTestNumberOfTests(string file)
        {
            if (string.IsNullOrEmpty(file) == true)
                return 0;

            // Counts the [Test] attributes, whole word only, so [TestFixture], [TestCase] and
            // [TestcaseID] are not counted.
            var pattern = @"\[Test\b";

            // The IsMatch check only skips building a collection; Matches alone would return 0
            // too.
            if (Regex.IsMatch(file, pattern, RegexOptions.Multiline) == true)
                return Regex.Matches(file, pattern, RegexOptions.Multiline).Count;

            return 0;
        }
        #endregion
    }
}
