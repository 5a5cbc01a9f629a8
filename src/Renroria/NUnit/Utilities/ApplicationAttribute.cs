using NUnit.Framework;

namespace Renroria.NUnit.Utilities
{
    /// <summary>
    /// The application a test fixture tests, kept as its Application property.
    /// </summary>
    public class ApplicationAttribute : PropertyAttribute
    {
        public ApplicationAttribute(string name)
            : base("Application", name)
        {
        }
    }
}
