/*
 * Keeps a project's menus, components and pages in one XML-serializable object and looks them up
 * by Name. It offers add, find, remove, rename, merge, count and file load and save over them.
 * Every operation works through the lists that the project's GetListOf* methods return. Removing
 * or renaming a page also rewrites each menu method and control Target that holds the page's name.
 * Loading replaces the current project with the one read from the file, while Merge folds another
 * repository's objects into this one, one kind at a time.
 */
using System;
using System.Linq;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Collections.Generic;

namespace Renroria.Web.ObjectRepository
{
    /// <summary>
    /// XmlRoot names the document root ObjectRepository, and the project is written as its Project
    /// child, so files saved by SaveXmlFile load back through LoadXmlFile.
    /// </summary>
    [Serializable, XmlRoot("ObjectRepository")]
    public class GenericObjectRepository
    {
        #region .Properties.
        /// <summary>
        /// Initialised here so a repository created with new has a project to query before anything
        /// is loaded.
        /// </summary>
        [XmlElement("Project")]
        public ObjectRepositoryProject project { get; set; } = new ObjectRepositoryProject();
        #endregion

        #region .Methods.
        public List<ObjectRepositoryMenu> GetListOfMenus() { return project.GetListOfMenus(); }
        public List<ObjectRepositoryComponent> GetListOfComponents() { return project.GetListOfComponents(); }
        public List<ObjectRepositoryPage> GetListOfPages() { return project.GetListOfPages(); }

        /// <summary>
        /// Each ordered list is a new list built by ToList, so adding to or removing from it leaves
        /// the repository unchanged; OrderBy keeps equal names in their stored order.
        /// </summary>
        public List<ObjectRepositoryMenu> GetOrderedListOfMenus() { return project.GetListOfMenus().OrderBy(x => x.Name).ToList(); }
        public List<ObjectRepositoryComponent> GetOrderedListOfComponents() { return project.GetListOfComponents().OrderBy(x => x.Name).ToList(); }
        public List<ObjectRepositoryPage> GetOrderedListOfPages() { return project.GetListOfPages().OrderBy(x => x.Name).ToList(); }

        /// <summary>
        /// No name check is made here, so duplicates can be added; Get, Remove and Rename then act
        /// only on the first object with that name.
        /// </summary>
        public void AddMenu(ObjectRepositoryMenu menu) { GetListOfMenus().Add(menu); }
        public void AddComponent(ObjectRepositoryComponent component) { GetListOfComponents().Add(component); }
        public void AddPage(ObjectRepositoryPage page) { GetListOfPages().Add(page); }

        /// <summary>
        /// Uses string equality, so the match is exact and case-sensitive: "Home" does not match
        /// "home".
        /// </summary>
        public bool IsMenuAdded(string value) { return GetListOfMenus().Any(m => m.Name == value); }
        public bool IsComponentAdded(string value) { return GetListOfComponents().Any(m => m.Name == value); }
        public bool IsPageAdded(string value) { return GetListOfPages().Any(m => m.Name == value); }

        /// <summary>
        /// True when any menu, component or page uses the name; for example, a name used only by a
        /// component still returns true.
        /// </summary>
        public bool IsPageObjectAdded(string value)
        {
            if (IsMenuAdded(value)) return true;
            if (IsComponentAdded(value)) return true;
            if (IsPageAdded(value)) return true;
            return false;
        }

        /// <summary>
        /// Returns the first object with this name, or null when none has it.
        /// </summary>
        public ObjectRepositoryMenu GetMenu(string value)
        {
            if (IsMenuAdded(value)) return GetListOfMenus().Find(x => x.Name == value);
            return null;
        }
        public ObjectRepositoryComponent GetComponent(string value)
        {
            if (IsComponentAdded(value)) return GetListOfComponents().Find(x => x.Name == value);
            return null;
        }
        public ObjectRepositoryPage GetPage(string value)
        {
            if (IsPageAdded(value)) return GetListOfPages().Find(x => x.Name == value);
            return null;
        }

        /// <summary>
        /// Removes at most one object, the first match; an unknown name does nothing.
        /// </summary>
        public void RemoveMenu(string value)
        {
            if (IsMenuAdded(value))
            {
                var menu = GetListOfMenus().Find(x => x.Name == value);
                GetListOfMenus().Remove(menu);
            }
        }
        public void RemoveComponent(string value)
        {
            if (IsComponentAdded(value))
            {
                var component = GetListOfComponents().Find(x => x.Name == value);
                GetListOfComponents().Remove(component);
            }
        }
        /// <summary>
        /// After the page is gone, each menu method Target and each control Target in menus,
        /// components and the remaining pages that equals the removed name is set to null.
        /// </summary>
        public void RemovePage(string value)
        {
            if (IsPageAdded(value))
            {
                var pageToRemove = GetListOfPages().Find(x => x.Name == value);
                GetListOfPages().Remove(pageToRemove);

                foreach(var menu in GetListOfMenus())
                {
                    foreach(var method in menu.ListOfMenuMethods)
                    {
                        if (method.Target == value)
                        {
                            method.Target = null;
                        }
                    }
                    foreach (var control in menu.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = null;
                        }
                    }
                }
                foreach (var component in GetListOfComponents())
                {
                    foreach (var control in component.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = null;
                        }
                    }
                }
                foreach (var page in GetListOfPages())
                {
                    foreach (var control in page.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = null;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing when newname is null or empty, when no menu has the old name, or when
        /// another menu already uses newname; Target values are not updated by this method.
        /// </summary>
        public void RenameMenu(string value, string newname)
        {
            if (string.IsNullOrEmpty(newname)) return;
            if (IsMenuAdded(value) == true && IsMenuAdded(newname) == false)
            {
                GetListOfMenus().Find(x => x.Name == value).Name = newname;
            }
        }
        public void RenameComponent(string value, string newname)
        {
            if (string.IsNullOrEmpty(newname)) return;
            if (IsComponentAdded(value) == true && IsComponentAdded(newname) == false)
            {
                GetListOfComponents().Find(x => x.Name == value).Name = newname;
            }
        }
        /// <summary>
        /// The second condition lets a page be "renamed" to its own name, which changes nothing.
        /// Renaming "Home" to "Start" sets the page's Name to "Start" and turns every Target "Home"
        /// into "Start"; if a page called "Start" already exists, nothing changes.
        /// </summary>
        public void RenamePage(string value, string newname)
        {
            if (string.IsNullOrEmpty(newname)) return;
            if ((IsPageAdded(value) == true && IsPageAdded(newname) == false) ||
                (IsPageAdded(value) == true && value == newname))
            {
                // GetPage cannot return null here because IsPageAdded(value) was checked just
                // above.
                GetPage(value).Name = newname;

                /* Replace Target value in ALL objects.. */
                /* Handle Menu workspace.. */
                foreach (var menu in GetListOfMenus())
                {
                    foreach (var method in menu.ListOfMenuMethods)
                    {
                        if (method.Target == value)
                        {
                            method.Target = newname;
                        }
                    }
                    foreach (var control in menu.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = newname;
                        }
                    }
                }
                /* Handle Component workspace.. */
                foreach (var component in GetListOfComponents())
                {
                    foreach (var control in component.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = newname;
                        }
                    }
                }
                /* Handle Page workspace.. */
                foreach (var page in GetListOfPages())
                {
                    foreach (var control in page.ListOfControls)
                    {
                        if (control.Target == value)
                        {
                            control.Target = newname;
                        }
                    }
                }
            }
        }
        #endregion

        #region .Methods, Xml.
        /// <summary>
        /// Throws before writing when the name is null or empty, or when its directory does not
        /// exist; a bare name such as repo.xml has an empty directory part, so it is rejected too.
        /// </summary>
        public void SaveXmlFile(string fileName)
        {
            if (string.IsNullOrEmpty(fileName)) throw new ArgumentNullException("Filename must have a value...");
            if (Directory.Exists(Path.GetDirectoryName(fileName)) == false) throw new DirectoryNotFoundException("Directory '" + Path.GetDirectoryName(fileName) + "' must exist...");

            // Serializes the whole repository, which writes the project with all its menus,
            // components and pages.
            XmlSerializer serializer = new XmlSerializer(typeof(GenericObjectRepository));
            // StreamWriter overwrites any existing file at this path; it is closed even when
            // serializing fails.
            using (TextWriter textWriter = new StreamWriter(fileName))
            {
                serializer.Serialize(textWriter, this);
            }
        }
        /// <summary>
        /// Throws when the name is null or empty or the file is not there. Only the loaded project
        /// is kept, and it replaces the current contents instead of merging with them.
        /// </summary>
        public void LoadXmlFile(string filename)
        {
            if (string.IsNullOrEmpty(filename)) throw new ArgumentNullException("Filename must have a value...");
            if (File.Exists(filename) == false) throw new FileNotFoundException("File must exist...");

            XmlSerializer serializer = new XmlSerializer(typeof(GenericObjectRepository));
            // Opened read-only with FileShare.Read, so other readers can open the file at the same
            // time.
            // The stream is closed even when the document does not deserialize.
            using (FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                // If the file does not deserialize, the exception leaves this method before the
                // assignment below, so the current project stays as it was.
                GenericObjectRepository loadedRepository = (GenericObjectRepository)serializer.Deserialize(fs);

                project = loadedRepository.project;
            }
        }
        #endregion

        /// <summary>
        /// Takes menus, then components, then pages, matching each by Name within its own kind. An
        /// existing object gets its own Merge call, and a new name is added with AddMenu,
        /// AddComponent or AddPage. The first invalid object throws, and anything merged before it
        /// stays merged.
        /// </summary>
        public void Merge(GenericObjectRepository other)
        {
            foreach (var menu in other.GetListOfMenus())
            {
                if (menu.IsValid())
                {
                    if (IsMenuAdded(menu.Name))
                    {
                        GetMenu(menu.Name).Merge(menu);
                    }
                    else
                    {
                        AddMenu(menu);
                    }
                }
                else
                {
                    throw new InvalidOperationException("Tried adding invallid menu: Class = " + menu.Name);
                }
            }

            foreach (var component in other.GetListOfComponents())
            {
                if (component.IsValid())
                {
                    if (IsComponentAdded(component.Name))
                    {
                        GetComponent(component.Name).Merge(component);
                    }
                    else
                    {
                        AddComponent(component);
                    }
                }
                else
                {
                    throw new InvalidOperationException("Tried adding invallid component: Class = " + component.Name);
                }
            }

            foreach (var page in other.GetListOfPages())
            {
                if (page.IsValid())
                {
                    if (IsPageAdded(page.Name))
                    {
                        GetPage(page.Name).Merge(page);
                    }
                    else
                    {
                        AddPage(page);
                    }
                }
                else
                {
                    throw new InvalidOperationException("Tried adding invallid page: Class = " + page.Name);
                }
            }
        }

        /// <summary>
        /// Each count is the length of the matching list, so duplicate names are counted
        /// separately.
        /// </summary>
        public int GetNumberOfMenus() { return GetListOfMenus().Count; }
        public int GetNumberOfComponents() { return GetListOfComponents().Count; }
        public int GetNumberOfPages() { return GetListOfPages().Count; }
        /// <summary>
        /// Sums the three kinds; for example, 2 menus, 3 components and 4 pages give 9.
        /// </summary>
        public int GetNumberOfPageObjects() { return (GetNumberOfMenus() + GetNumberOfComponents() + GetNumberOfPages()); }
        /// <summary>
        /// Counts controls of every kind, and for menus adds their menu methods as well: one menu
        /// with 2 controls and 3 methods plus one page with 4 controls gives 9.
        /// </summary>
        public int GetNumberOfControls()
        {
            int count = 0;
            foreach (var menu in GetListOfMenus()) { count += (menu.ListOfControls.Count + menu.ListOfMenuMethods.Count); }
            foreach (var component in GetListOfComponents()) { count += component.ListOfControls.Count; }
            foreach (var page in GetListOfPages()) { count += page.ListOfControls.Count; }
            return count;
        }
    }
}
