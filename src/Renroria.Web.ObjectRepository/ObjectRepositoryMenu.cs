/*
 * Extends the container with a list of menu methods, serialized as a Methods element of Method
 * items, and merges them after the inherited controls. Methods are matched by equal hash codes,
 * which ObjectRepositoryMenuMethod derives from Path alone, so two entries with the same Path are
 * treated as one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
    [Serializable]
    public class ObjectRepositoryMenu : ObjectRepositoryContainer
    {
        private List<ObjectRepositoryMenuMethod> _ListOfMenuMethods = new List<ObjectRepositoryMenuMethod>();

        [XmlArray("Methods"), XmlArrayItem("Method")]
        public List<ObjectRepositoryMenuMethod> ListOfMenuMethods
        {
            get
            {
                return _ListOfMenuMethods;
            }
            internal set
            {
                _ListOfMenuMethods = value;
            }
        }

        /// <summary>
        /// Appends without a duplicate check, so the same Path can appear twice.
        /// </summary>
        public void AddMethod(ObjectRepositoryMenuMethod method)
        {
            ListOfMenuMethods.Add(method);
        }

        /// <summary>
        /// Removes only the first method with a matching hash; no match leaves the list unchanged.
        /// </summary>
        public void RemoveMethod(ObjectRepositoryMenuMethod method)
        {
            if (IsMethodAdded(method))
            {
                int index = ListOfMenuMethods.FindIndex(m => m.GetHashCode() == method.GetHashCode());
                ListOfMenuMethods.RemoveAt(index);
            }
        }

        /// <summary>
        /// Returns the stored method rather than the argument so Merge updates it in place, or null
        /// when none matches.
        /// </summary>
        public ObjectRepositoryMenuMethod GetMethod(ObjectRepositoryMenuMethod method)
        {
            if (IsMethodAdded(method))
            {
                return ListOfMenuMethods.FirstOrDefault(m => m.GetHashCode() == method.GetHashCode());
            }
            else
            {
                return null;
            }
        }

        public bool IsMethodAdded(ObjectRepositoryMenuMethod method)
        {
            return ListOfMenuMethods.Any(m => m.GetHashCode() == method.GetHashCode());
        }

        /// <summary>
        /// other must be an ObjectRepositoryMenu: the as cast yields null otherwise and reading its
        /// list throws NullReferenceException. Controls are merged first, so a method with an empty
        /// Path throws after those changes are already applied.
        /// </summary>
        public override void Merge(ObjectRepositoryContainer other)
        {
            base.Merge(other);
            // Merge the methods checking if it does not exist or adding it, if the method exists the method is merged in it's place
            foreach (ObjectRepositoryMenuMethod m in (other as ObjectRepositoryMenu).ListOfMenuMethods)
            {
                if (m.IsValid())
                {
                    if (IsMethodAdded(m))
                    {
                        this.GetMethod(m).Merge(m);
                    }
                    else
                    {
                        this.AddMethod(m);
                    }
                }
                else
                {
                    throw new InvalidOperationException("Tried adding invalid menu method to menu '" + this.Name + "': " + m.Name);
                }
            }
        }
    }
}
