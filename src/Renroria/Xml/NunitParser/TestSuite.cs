/*
 * Holds one fixture's report fields and its test cases, and counts the cases by result. Counting
 * compares each case's Result string with an NUnitResults name, so a case counts only when its
 * Result is spelled exactly as that name. The parser in TestProject writes Result that way,
 * mapping Warning to Passed and any unknown result to Inconclusive.
 */
using System.Collections.Generic;
using System.Linq;

namespace Renroria.Xml.NunitParser
{
    /// <summary>
    /// One test fixture as NUnit ran it, with its test cases. Date and Time are the parts of the
    /// fixture's start time.
    /// </summary>
    public class TestSuite
    {
        public string Name { get; set; }
        public string Category { get; set; }
        public string Id { get; set; }
        public string Description { get; set; }
        public string Output { get; set; }
        public string StackTrace { get; set; }
        public string Message { get; set; }
        public string Result { get; set; }
        public string Date { get; set; }
        public string Time { get; set; }

        public List<TestCase> ListOfTestCases { get; } = new List<TestCase>();

        public int GetNumberOfPassedTests() { return GetNumberOfTests(NUnitResults.Passed); }
        public int GetNumberOfSkippedTests() { return GetNumberOfTests(NUnitResults.Skipped); }
        public int GetNumberOfInconclusiveTests() { return GetNumberOfTests(NUnitResults.Inconclusive); }
        public int GetNumberOfFailedTests() { return GetNumberOfTests(NUnitResults.Failed); }

        public bool ContainsTypeOfTests(string result)
        {
            return ListOfTestCases.Any(testCase => testCase.Result == result);
        }

        private int GetNumberOfTests(NUnitResults result)
        {
            // Each case is compared with the enum value's name; for example, NUnitResults.Failed
            // is matched against the string "Failed".
            return ListOfTestCases.Count(testCase => testCase.Result == result.ToString());
        }
    }
}
