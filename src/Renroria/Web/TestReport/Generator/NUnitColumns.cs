/*
 * Declares a fixed set of named keys for an NUnit test report, from project and suites down to
 * case details, outcome counts and properties.
 */
namespace Renroria.Web.TestReport.Generator
{
    public enum NUnitColumns
    {
        /// <summary>
        /// Values count up from zero in declaration order, so inserting or reordering members
        /// changes every later value.
        /// </summary>
        Project,
        Testsuites,
        Testsuite,
        Testcases,
        Testcase,
        No,
        Id,
        Name,
        Description,
        Steps,
        Stacktrace,
        Message,
        Picture,
        Video,
        Passed,
        Failed,
        Inconclusive,
        Skipped,
        Total,
        Date,
        Status,
        Property,
        Value
    }
}
