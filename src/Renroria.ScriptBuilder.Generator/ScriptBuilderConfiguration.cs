/*
 * Holds the settings read by ScriptBuilderGenerator to emit one NUnit fixture. Name becomes the
 * class name, the two namespaces feed the using and namespace lines, SolutionName and
 * SolutionSubName build type names, and ListOfActionwords supplies the steps in order.
 */
using System.Collections.Generic;

namespace Renroria.ScriptBuilder.Generator
{
    public class ScriptBuilderConfiguration
    {
        public string Name
        {
            get;
            set;
        }

        public string Description
        {
            get;
            set;
        }

        public string Identifier
        {
            get;
            set;
        }

        public string Category
        {
            get;
            set;
        }

        public string ObjectRepositoryNameSpace
        {
            get;
            set;
        }

        public string ObjectRepositoryTestsNameSpace
        {
            get;
            set;
        }

        /// <summary>
        /// Generation fails when this is empty; it is also emitted as the fixture's first Category
        /// attribute.
        /// </summary>
        public string SolutionName
        {
            get;
            set;
        }

        public string SolutionSubName
        {
            get;
            set;
        }

        /// <summary>
        /// The setter is private; callers add the steps to the list, which starts empty.
        /// </summary>
        public List<ScriptBuilderConfigurationActionword> ListOfActionwords
        {
            get;
            private set;
        } = new List<ScriptBuilderConfigurationActionword>();
    }
}
