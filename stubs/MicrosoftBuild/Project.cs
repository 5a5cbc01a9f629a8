using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Build.Evaluation
{
    /// <summary>
    /// Stand-in for the MSBuild project evaluation library: a classic project file read as XML, with
    /// its items as written (no properties, imports or wildcards are evaluated) and items added to
    /// or removed from it.
    /// </summary>
    public class Project
    {
        private readonly string fullPath;
        private readonly XDocument document;

        public Project(string projectFile)
        {
            fullPath = projectFile;
            document = XDocument.Load(projectFile, LoadOptions.PreserveWhitespace);
            ProjectCollection = ProjectCollection.GlobalProjectCollection;
        }

        public ProjectCollection ProjectCollection { get; private set; }

        public ICollection<ProjectItem> Items
        {
            get { return ItemElements().Select(element => new ProjectItem(element)).ToList(); }
        }

        public ICollection<ProjectItem> GetItems(string itemType)
        {
            return Items.Where(item => item.ItemType == itemType).ToList();
        }

        /// <summary>
        /// Adds the item to the first item group that holds items of its type, else to a new group.
        /// </summary>
        public IList<ProjectItem> AddItem(string itemType, string unevaluatedInclude)
        {
            XNamespace ns = document.Root.Name.Namespace;
            XElement group = ItemElements().Where(e => e.Name.LocalName == itemType).Select(e => e.Parent).FirstOrDefault();
            if (group == null)
            {
                group = new XElement(ns + "ItemGroup");
                XElement lastGroup = document.Root.Elements(ns + "ItemGroup").LastOrDefault();
                if (lastGroup != null)
                    lastGroup.AddAfterSelf(group);
                else
                    document.Root.Add(group);
            }

            var element = new XElement(ns + itemType, new XAttribute("Include", unevaluatedInclude));
            group.Add(element);
            return new List<ProjectItem> { new ProjectItem(element) };
        }

        public bool RemoveItem(ProjectItem item)
        {
            XElement element = ItemElements().FirstOrDefault(e => e.Name.LocalName == item.ItemType && (string)e.Attribute("Include") == item.UnevaluatedInclude);
            if (element == null)
                return false;

            element.Remove();
            return true;
        }

        public void Save()
        {
            document.Save(fullPath);
        }

        private IEnumerable<XElement> ItemElements()
        {
            return document.Root.Elements(document.Root.Name.Namespace + "ItemGroup").Elements().Where(element => element.Attribute("Include") != null);
        }
    }
}
