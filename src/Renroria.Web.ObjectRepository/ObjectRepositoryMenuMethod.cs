/*
 * Describes one menu entry keyed by its Path, with a Name and Target written as XML attributes.
 * Entries with the same Path hash alike, which is how a menu finds one to merge into, and Merge
 * then overlays only non-empty Name and Target values.
 */
using System;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
    [Serializable]
    public class ObjectRepositoryMenuMethod : IObjectRepositoryElement
    {
        private string _Name;
        private string _Path;
        private string _Target;
        private string _Location;

        [XmlAttribute("name")]
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }

        [XmlAttribute("path")]
        public string Path
        {
            get
            {
                return _Path;
            }
            set
            {
                _Path = value;
            }
        }

        [XmlAttribute("target")]
        public string Target
        {
            get
            {
                return _Target;
            }
            set
            {
                _Target = value;
            }
        }

        /// <summary>
        /// Not serialized, and Merge never copies it.
        /// </summary>
        [XmlIgnore]
        public string Location
        {
            get
            {
                return _Location;
            }
            set
            {
                _Location = value;
            }
        }

        /// <summary>
        /// Only Path feeds the hash, and a null Path hashes the same as an empty one; Name and
        /// Target can change through Merge without moving the entry's identity.
        /// </summary>
        public override int GetHashCode()
        {
            return string.Concat(new string[] { this.Path }).GetHashCode();
        }

        /// <summary>
        /// Path is never overwritten because it is the matching key.
        /// </summary>
        public void Merge(ObjectRepositoryMenuMethod other)
        {
            // If the passed method has a defined name, copy it to this item
            if (!string.IsNullOrEmpty(other.Name))
            {
                this.Name = other.Name;
            }
            // If the passed method has a defined target, copy it to this item
            if (!string.IsNullOrEmpty(other.Target))
            {
                this.Target = other.Target;
            }
        }

        /// <summary>
        /// A whitespace-only Path passes, unlike the container's Name check.
        /// </summary>
        public bool IsValid()
        {
            return !string.IsNullOrEmpty(this.Path);
        }
    }
}
