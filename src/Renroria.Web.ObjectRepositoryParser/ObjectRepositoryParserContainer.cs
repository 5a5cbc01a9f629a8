/*
 * Describes one class as a name, a base class and a list of methods, mapped to XML with name and
 * baseClass as attributes and each method as a Method element under Methods. Methods are appended
 * with AddMethod and found either by full signature hash or by name and parameter count.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepositoryParser
{
    [Serializable]
    public class ObjectRepositoryParserContainer
    {
        private string _name;
        private string _baseClass;
        private List<ObjectRepositoryParserMethod> _listOfMethods = new List<ObjectRepositoryParserMethod>();

        #region Properties

        [XmlAttribute("name")]
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        [XmlAttribute("baseClass")]
        public string BaseClass
        {
            get { return _baseClass; }
            set { _baseClass = value; }
        }

        [XmlArray("Methods")]
        [XmlArrayItem("Method")]
        public List<ObjectRepositoryParserMethod> listOfMethods
        {
            get { return _listOfMethods; }
            private set { _listOfMethods = value; }
        }

        #endregion

        /// <summary>
        /// Compares signature hashes, so a match needs the same name, return value and ordered
        /// parameter types and names.
        /// </summary>
        public bool ContainsMethod( ObjectRepositoryParserMethod method )
        {
            return listOfMethods.Any( m => m.GetHashCode() == method.GetHashCode() );
        }

        public bool ContainsMethod( string name, int paramCount )
        {
            return listOfMethods.Any( m => m.Name == name && m.listOfParameters.Count == paramCount );
        }

        public void AddMethod( ObjectRepositoryParserMethod method )
        {
            listOfMethods.Add( method );
        }

        /// <summary>
        /// Ignores parameter types, returning the first method with this name and count, or null
        /// when none matches.
        /// </summary>
        public ObjectRepositoryParserMethod GetMethod( string name, int paramCount )
        {
            return listOfMethods.FirstOrDefault( m => m.Name == name && m.listOfParameters.Count == paramCount );
        }
    }
}
