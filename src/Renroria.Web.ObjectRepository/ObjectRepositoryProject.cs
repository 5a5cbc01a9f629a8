/*
 * Serves as the root object for XML serialization of a repository, holding menus, components and
 * pages as Menus, Components and Pages elements with Menu, Component and Page items. Each list is
 * created at construction, and the internal getters hand out those same instances.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
    [Serializable]
    public class ObjectRepositoryProject
    {
        private List<ObjectRepositoryMenu> _ListOfMenus = new List<ObjectRepositoryMenu>();
        private List<ObjectRepositoryComponent> _ListOfComponents = new List<ObjectRepositoryComponent>();
        private List<ObjectRepositoryPage> _ListOfPages = new List<ObjectRepositoryPage>();

        [XmlArray("Menus"), XmlArrayItem("Menu")]
        public List<ObjectRepositoryMenu> ListOfMenus
        {
            get
            {
                return _ListOfMenus;
            }
            // The private setter stops callers from swapping the list, but its contents can still
            // be changed through the getter.
            private set
            {
                _ListOfMenus = value;
            }
        }

        [XmlArray("Components"), XmlArrayItem("Component")]
        public List<ObjectRepositoryComponent> ListOfComponents
        {
            get
            {
                return _ListOfComponents;
            }
            private set
            {
                _ListOfComponents = value;
            }
        }

        [XmlArray("Pages"), XmlArrayItem("Page")]
        public List<ObjectRepositoryPage> ListOfPages
        {
            get
            {
                return _ListOfPages;
            }
            private set
            {
                _ListOfPages = value;
            }
        }

        /// <summary>
        /// Returns the live list, not a copy, so additions by callers change this project directly.
        /// </summary>
        internal List<ObjectRepositoryMenu> GetListOfMenus()
        {
            return this.ListOfMenus;
        }

        internal List<ObjectRepositoryComponent> GetListOfComponents()
        {
            return this.ListOfComponents;
        }

        internal List<ObjectRepositoryPage> GetListOfPages()
        {
            return this.ListOfPages;
        }
    }
}
