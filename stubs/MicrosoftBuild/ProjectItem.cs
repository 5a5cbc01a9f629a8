using System.Xml.Linq;

namespace Microsoft.Build.Evaluation
{
    /// <summary>
    /// Stand-in for an item of an MSBuild project: its type and its Include as written.
    /// </summary>
    public class ProjectItem
    {
        internal ProjectItem(XElement element)
        {
            ItemType = element.Name.LocalName;
            UnevaluatedInclude = (string)element.Attribute("Include");
        }

        public string ItemType { get; private set; }

        public string UnevaluatedInclude { get; private set; }

        public string EvaluatedInclude
        {
            get { return UnevaluatedInclude; }
        }
    }
}
