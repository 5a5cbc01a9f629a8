using NUnit.Framework;

namespace Renroria.NUnit.Utilities
{
    /// <summary>
    /// The identifier of a test script, kept as the TestcaseID property of the test.
    /// </summary>
    public class TestcaseIDAttribute : PropertyAttribute
    {
        public TestcaseIDAttribute(string id)
            : base("TestcaseID", id)
        {
        }
    }
}
