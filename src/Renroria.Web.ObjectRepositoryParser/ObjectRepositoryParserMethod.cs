/*
 * Describes one method of a parsed class: its name, return value, a constructor flag and an
 * ordered parameter list, each mapped to XML attributes or a Parameters element. Parameters come
 * either from a declaration string or as ready objects, and the resulting signature feeds
 * GetHashCode, which the container uses to tell whether it already holds a method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepositoryParser
{
    [Serializable]
    public class ObjectRepositoryParserMethod
    {
        private string _name;
        private string _returnValue;
        private bool _constructor;
        private List<ObjectRepositoryParserMethodParameter> _listOfParameters = new List<ObjectRepositoryParserMethodParameter>();

        #region Properties

        [XmlAttribute("name")]
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        [XmlAttribute("returnValue")]
        public string ReturnValue
        {
            get { return _returnValue; }
            set { _returnValue = value; }
        }

        [XmlAttribute("constructor", DataType = "boolean")]
        public bool Constructor
        {
            get { return _constructor; }
            set { _constructor = value; }
        }

        [XmlArray("Parameters")]
        [XmlArrayItem("Parameter")]
        public List<ObjectRepositoryParserMethodParameter> listOfParameters
        {
            get { return _listOfParameters; }
            internal set { _listOfParameters = value; }
        }

        #endregion

        /// <summary>
        /// For example "int count = 5" splits into four tokens, giving type int, name count and
        /// Optional true because of the '='; a string with fewer than two tokens throws
        /// IndexOutOfRangeException.
        /// </summary>
        public void AddParameter( string parameter )
        {
            // Split the parameter declaration to get the data we need.
            string[] parameterStringParts = parameter.Split( new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries );
            string type = parameterStringParts[ 0 ];
            string name = parameterStringParts[ 1 ];
            // Create a new method parameter.
            listOfParameters.Add( new ObjectRepositoryParserMethodParameter()
            {
                Name = name,
                Type = type,
                Optional = parameter.Contains( '=' )
            } );
        }

        public void AddParameter( ObjectRepositoryParserMethodParameter parameter )
        {
            listOfParameters.Add( parameter );
        }

        /// <summary>
        /// Concatenates the name, the return value and each parameter's type and name in order, so
        /// Load returning void with int id hashes "Loadvoidintid"; the Constructor and Optional
        /// flags are left out.
        /// </summary>
        public override int GetHashCode()
        {
            string signatureString = this.Name + this.ReturnValue;
            foreach ( ObjectRepositoryParserMethodParameter p in listOfParameters )
                signatureString += p.Type + p.Name;
            return signatureString.GetHashCode();
        }
    }
}
