namespace Renroria.Xml.NunitParser
{
    /// <summary>
    /// One name and value shown among the properties of a test report.
    /// </summary>
    public class TestProperty
    {
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
