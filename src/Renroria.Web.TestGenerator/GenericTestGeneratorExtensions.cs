/*
 * Builds generated C# source code as a list of text lines. GenerateExtensionClassFile produces an
 * empty partial class in the namespace "{ProjectName}.Web.API.Tests". GenerateExtensionClassMethod
 * is then called on that same list, once per stub, to insert a static method before the class and
 * namespace closing braces.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Randomizer;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorExtensions
    {
        internal static List<string> GenerateExtensionClassFile(TestGeneratorConfiguration configuration, string name)
        {
            if (configuration == null)
            {
                throw new ArgumentException(string.Format("Configuration must have a value..."));
            }

            if (name == null)
            {
                throw new ArgumentException(string.Format("Argument 'name' must have a value..."));
            }

            var listOfLines = new List<string>();

            listOfLines.Add(string.Format("using System;"));
            listOfLines.Add(string.Format(""));
            listOfLines.Add(string.Format("namespace {0}.Web.API.Tests", configuration.ProjectName));
            listOfLines.Add(string.Format("{{"));
            listOfLines.Add(string.Format("public partial class {0}", name));
            listOfLines.Add(string.Format("{{"));
            listOfLines.Add(string.Format("}}"));
            listOfLines.Add(string.Format("}}"));

            return listOfLines;
        }

        /// <summary>
        /// Edits the given list in place and returns that same list instance.
        /// </summary>
        internal static List<string> GenerateExtensionClassMethod(List<string> listOfLines, string name, string description, string parameters, string target)
        {
            if (string.IsNullOrEmpty(description))
            {
                description = string.Format("Extension Method {0}", name);
            }

            // Drops the last two lines, taken to be the class and namespace closing braces, so the
            // new method lands inside the class; they are appended again at the end.
            if (listOfLines.Count > 2)
            {
                listOfLines.RemoveAt(listOfLines.Count - 1);
                listOfLines.RemoveAt(listOfLines.Count - 1);
            }

            // On the 8-line skeleton, trimming leaves "{" last, so no blank line is added before
            // the first method; later calls find the previous method's "}" and add one.
            if (listOfLines[listOfLines.Count - 1].Trim() != "{")
            {
                listOfLines.Add(string.Format(""));
            }
            listOfLines.Add(string.Format("/// <summary>"));
            listOfLines.Add(string.Format("/// {0}", description));
            listOfLines.Add(string.Format("/// </summary>"));
            // The caller supplies parameters as a ready-made text list, for example "string a, int
            // b".
            listOfLines.Add(string.Format("public static {0} {1}({2})", target, name, parameters));
            listOfLines.Add(string.Format("{{"));
            // The generated code only compiles if target has an accessible parameterless
            // constructor.
            listOfLines.Add(string.Format("{0} data = new {0}();", target));
            listOfLines.Add(string.Format(""));
            listOfLines.Add("throw new NotImplementedException();");
            listOfLines.Add(string.Format(""));
            listOfLines.Add(string.Format("return data;"));
            listOfLines.Add(string.Format("}}"));
            // Class
            listOfLines.Add(string.Format("}}"));
            // Namespace
            listOfLines.Add(string.Format("}}"));

            return listOfLines;
        }
    }
}
