namespace Renroria.Xml.NunitParser
{
    /// <summary>
    /// One test method as NUnit ran it. Result is one of the NUnitResults names.
    /// </summary>
    public class TestCase
    {
        public string Name { get; set; }
        public string Output { get; set; }
        public string StackTrace { get; set; }
        public string Message { get; set; }
        public string Result { get; set; }
        public string Category { get; set; }
    }
}
