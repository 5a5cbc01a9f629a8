/*
 * Describes one script step: Type marks validation steps, ReturnValue decides whether the step is
 * a getter, and Name holds the call text. The generator never reads Page or ListOfParameters.
 */
using System.Collections.Generic;

namespace Renroria.ScriptBuilder.Generator
{
    public class ScriptBuilderConfigurationActionword
    {
        public int Type
        {
            get;
            set;
        }

        public string Page
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }

        /// <summary>
        /// Exactly string, int, double or bool makes the step a getter; any other value makes it a
        /// page call.
        /// </summary>
        public string ReturnValue
        {
            get;
            set;
        }

        public List<ScriptBuilderConfigurationActionwordParameter> ListOfParameters
        {
            get;
            private set;
        } = new List<ScriptBuilderConfigurationActionwordParameter>();

        /// <summary>
        /// This adds to ListOfParameters, which has a private setter and starts empty.
        /// </summary>
        public void AddParameter(string name, string type)
        {
            var parameter = new ScriptBuilderConfigurationActionwordParameter();
            parameter.Name = name;
            parameter.Type = type;

            ListOfParameters.Add(parameter);
        }
    }
}
