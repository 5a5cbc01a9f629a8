/*
 * Holds one parameter's name and type as plain strings. Both properties read and write their
 * backing fields directly with no checks, so either can be null or empty.
 */
using System;

namespace Renroria.ScriptBuilder.Generator
{
    public class ScriptBuilderConfigurationActionwordParameter
    {
        private string parameterName;
        private string parameterType;
        
        public string Name
        {
            get
            {
                return parameterName;
            }
            set
            {
                parameterName = value;
            }
        }
        
        public string Type
        {
            get
            {
                return parameterType;
            }
            set
            {
                parameterType = value;
            }
        }
    }
}
