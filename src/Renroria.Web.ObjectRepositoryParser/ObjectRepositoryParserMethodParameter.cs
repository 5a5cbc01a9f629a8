/*
 * Holds one method parameter's name, type and optional flag as XML attributes, with a hash drawn
 * from its type and name.
 */
using System;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepositoryParser
{
    [Serializable]
    public class ObjectRepositoryParserMethodParameter
    {
        private string _name;
        private string _type;
        private bool _optional;

        #region Properties

        [XmlAttribute("name")]
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        [XmlAttribute("type")]
        public string Type
        {
            get { return _type; }
            set { _type = value; }
        }

        [XmlAttribute("optional", DataType = "boolean")]
        public bool Optional
        {
            get { return _optional; }
            set { _optional = value; }
        }

        #endregion

        /// <summary>
        /// Optional is left out, so "int x" and "int x = 0" hash alike; the method signature hash
        /// uses the same type-then-name order.
        /// </summary>
        public override int GetHashCode()
        {
            return ( this.Type + this.Name ).GetHashCode();
        }
    }
}
