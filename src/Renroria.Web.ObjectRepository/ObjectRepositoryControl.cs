/*
 * Holds one repository control whose name, type, locator and optional settings map to XML
 * attributes, while XPath and SortId are skipped by the serializer. Identity is built from Type,
 * Name and Locator. GetHashCode hashes that key, and Merge compares the keys before copying
 * settings from another control. IsValid requires all three identity parts to be non-blank.
 * IsIgnored reads the Ignore string as a flag.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
	[Serializable()]
	public class ObjectRepositoryControl : IObjectRepositoryElement
	{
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

		[XmlAttribute("type")]
		public string Type
		{
			get
			{
				return _Type;
			}
			set
			{
				_Type = value;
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

		[XmlAttribute("options")]
		public string Options
		{
			get
			{
				return _Options;
			}
			set
			{
				_Options = value;
			}
		}

		[XmlAttribute("maxlength")]
		public string Maxlength
		{
			get
			{
				return _Maxlength;
			}
			set
			{
				_Maxlength = value;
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

		[XmlAttribute("ignore")]
		public string Ignore
		{
			get
			{
				return _Ignore;
			}
			set
			{
				_Ignore = value;
			}
		}

		[XmlAttribute("default")]
		public string Default
		{
			get
			{
				return _Default;
			}
			set
			{
				_Default = value;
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
		/// Gets or sets the element xpath
		/// </summary>
		[XmlIgnore]
		public string XPath
		{
			get
			{
				return _XPath;
			}
			set
			{ 
				_XPath = value;
			}
		}

		/// <summary>
		/// Gets or sets an identifier defining position of object in the build up structure
		/// </summary>
		[XmlIgnore]
		public string SortId
		{
			get
			{
				return _SortId;
			}
			set
			{
				_SortId = value;
			}
		}

		public override int GetHashCode()
		{
			// Concatenating a null string gives an empty string, so a null part and an empty part
			// produce the same key.
			return (Type + Name + Locator).GetHashCode();
		}

		public virtual void Merge(ObjectRepositoryControl other)
		{
			// Copying only happens when both identity keys hash equally. Default, Location,
			// PageIdentifier, XPath and SortId are never taken from other.
			if (GetHashCode() == other.GetHashCode())
			{
				// A setting is overwritten only when other has a value, so an empty attribute on
				// other keeps the current value; for example, other.Options "" leaves this.Options
				// as it was.
				if (!String.IsNullOrEmpty(other.Options)) this.Options = other.Options;
				if (!String.IsNullOrEmpty(other.Maxlength)) this.Maxlength = other.Maxlength;
				if (!String.IsNullOrEmpty(other.Target)) this.Target = other.Target;
				if (!String.IsNullOrEmpty(other.Ignore)) this.Ignore = other.Ignore;
			}
		}

		public virtual bool IsValid()
		{
			// A whitespace-only value such as " " counts as missing here, while Merge only treats
			// null or "" as missing.
			return !String.IsNullOrWhiteSpace(Type) && !String.IsNullOrWhiteSpace(Name) && !String.IsNullOrWhiteSpace(Locator);
		}

		public override string ToString()
		{
			return "Name = " + Name + ", Type = " + Type + ", Locator = " + Locator;
		}

		public virtual bool IsIgnored() 
		{
			// ToLower makes "True" and "TRUE" match. Any other value, such as "yes" or "1", leaves
			// the control not ignored.
			if (!String.IsNullOrEmpty(Ignore) && Ignore.ToLower() == "true") 
				return true;
			return false;
		}

		private string _Name;
		private string _Type;
		private string _Locator;
		private string _Options;
		private string _Maxlength;
		private string _Target;
		private string _Ignore;
		private string _Default;
		private string _Location;
		private string _PageIdentifier;
		private string _XPath;
		private string _SortId;
	}
}
