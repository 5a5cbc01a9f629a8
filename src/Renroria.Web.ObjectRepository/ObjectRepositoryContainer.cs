/*
 * Models a named group of controls that XmlSerializer writes as attributes plus a Controls element
 * of Control items, and merges one such group into another. Controls are matched by equal hash
 * codes rather than by reference, and RemoveControl, GetControl and Merge all do their lookups
 * through IsControlAdded. Merge copies only non-empty identifier values, then folds each incoming
 * control into its match or appends it, so repeated loads of partial definitions accumulate into
 * one container.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
    [Serializable]
    public class ObjectRepositoryContainer : IObjectRepositoryElement
    {
        private string _Name;
        private string _Locator;
        private string _IdentifierTitle;
        private string _IdentifierLocation;
        private string _IdentifierLocator;
        private string _Image;
        private string _Location;
        private string _PageIdentifier;
        /// <summary>
        /// Starts as an empty list so Add works on a new or deserialized container; the setter can
        /// still replace it, including with null.
        /// </summary>
        private List<ObjectRepositoryControl> _ListOfControls = new List<ObjectRepositoryControl>();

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

        [XmlAttribute("locator")]
        public string Locator
        {
            get
            {
                return _Locator;
            }
            set
            {
                _Locator = value;
            }
        }

        [XmlAttribute("identifierTitle")]
        public string IdentifierTitle
        {
            get
            {
                return _IdentifierTitle;
            }
            set
            {
                _IdentifierTitle = value;
            }
        }

        [XmlAttribute("identifierLocation")]
        public string IdentifierLocation
        {
            get
            {
                return _IdentifierLocation;
            }
            set
            {
                _IdentifierLocation = value;
            }
        }

        [XmlAttribute("identifierLocator")]
        public string IdentifierLocator
        {
            get
            {
                return _IdentifierLocator;
            }
            set
            {
                _IdentifierLocator = value;
            }
        }

        /// <summary>
        /// Excluded from XML, so its value is lost on a save and reload round trip.
        /// </summary>
        [XmlIgnore]
        public string Image
        {
            get
            {
                return _Image;
            }
            set
            {
                _Image = value;
            }
        }

        [XmlAttribute("location")]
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

        [XmlAttribute("pageIdentifier")]
        public string PageIdentifier
        {
            get
            {
                return _PageIdentifier;
            }
            set
            {
                _PageIdentifier = value;
            }
        }

        /// <summary>
        /// Serialized as a Controls element holding one Control element per list item.
        /// </summary>
        [XmlArray("Controls"), XmlArrayItem("Control")]
        public List<ObjectRepositoryControl> ListOfControls
        {
            get
            {
                return _ListOfControls;
            }
            set
            {
                _ListOfControls = value;
            }
        }

        /// <summary>
        /// Appends without checking for a match, so adding the same control twice leaves duplicates
        /// that IsControlAdded cannot tell apart.
        /// </summary>
        public void AddControl(ObjectRepositoryControl control)
        {
            ListOfControls.Add(control);
        }

        /// <summary>
        /// Removes only the first control whose hash code matches; a control with no match leaves
        /// the list unchanged.
        /// </summary>
        public void RemoveControl(ObjectRepositoryControl control)
        {
            if (IsControlAdded(control))
            {
                int index = ListOfControls.FindIndex(m => m.GetHashCode() == control.GetHashCode());
                ListOfControls.RemoveAt(index);
            }
        }

        /// <summary>
        /// Compares GetHashCode of each stored control with the argument's, so a distinct instance
        /// with the same hash counts as already added.
        /// </summary>
        public bool IsControlAdded(ObjectRepositoryControl control)
        {
            return ListOfControls.Any(m => m.GetHashCode() == control.GetHashCode());
        }

        /// <summary>
        /// Returns the stored instance, not the argument, so Merge can update the entry already in
        /// the list; returns null when nothing matches.
        /// </summary>
        public ObjectRepositoryControl GetControl(ObjectRepositoryControl control)
        {
            if (IsControlAdded(control))
            {
                return ListOfControls.FirstOrDefault(c => c.GetHashCode() == control.GetHashCode());
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Name, Locator, Location, PageIdentifier and Image of other are never copied. An invalid
        /// control throws midway, leaving the identifier fields and earlier controls already
        /// merged. Unmatched controls are added by reference, so the same object then sits in both
        /// containers.
        /// </summary>
        public virtual void Merge(ObjectRepositoryContainer other)
        {
            // Merge the identifier and locator
            if (!string.IsNullOrEmpty(other.IdentifierTitle))
            {
                this.IdentifierTitle = other.IdentifierTitle;
            }
            if (!string.IsNullOrEmpty(other.IdentifierLocation))
            {
                this.IdentifierLocation = other.IdentifierLocation;
            }
            if (!string.IsNullOrEmpty(other.IdentifierLocator))
            {
                this.IdentifierLocator = other.IdentifierLocator;
            }

            // Merge the controls checking if it does not exist or adding it, if the control exists the control is merged in it's place
            foreach (ObjectRepositoryControl m in other.ListOfControls)
            {
                if (m.IsValid())
                {
                    if (IsControlAdded(m))
                    {
                        this.GetControl(m).Merge(m);
                    }
                    else
                    {
                        this.AddControl(m);
                    }
                }
                else
                {
                    throw new InvalidOperationException("Tried adding invalid control to page '" + this.Name + "': " + m.ToString());
                }
            }
        }

        /// <summary>
        /// The hash depends only on Name; string.Concat treats a null element as empty, so a null
        /// Name and an empty Name hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return string.Concat(new string[] { this.Name }).GetHashCode();
        }

        /// <summary>
        /// A null, empty or whitespace-only Name is invalid.
        /// </summary>
        public virtual bool IsValid()
        {
            return !string.IsNullOrWhiteSpace(this.Name);
        }
    }
}
