namespace Renroria.Xml.NunitParser
{
    /// <summary>
    /// The results a test suite or test case can have. The names double as report file names and
    /// as style classes.
    /// </summary>
    public enum NUnitResults
    {
        Passed,
        Failed,
        Inconclusive,
        Skipped
    }
}
