/*
 * Generates an empty partial class in the project's Web.API namespace and then appends stub
 * methods to it. GenerateExtensionClassFile returns lines that end with the class and namespace
 * closing braces. GenerateExtensionClassMethod removes those last two lines, appends one method
 * and closes everything again, so it can be called repeatedly on the same list. Each generated
 * method starts as a stub that throws NotImplementedException and refers to a Driver and an
 * optional logger it does not declare.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.CodeGenerator
{
    internal class GenericCodeGeneratorExtensions
    {
        internal static List<string> GenerateExtensionClassFile(CodeGeneratorConfiguration configuration, string name)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            // Only null is rejected here. An empty name still produces "public partial class" with
            // no class name.
            if (name == null)
            {
                throw new ArgumentException(String.Format("Argument 'name' must have a value..."));
            }

            var listOfLines = new List<string>();

            listOfLines.Add(String.Format("using OpenQA.Selenium;"));
            listOfLines.Add(String.Format("using Renroria.Logger;"));
            listOfLines.Add(String.Format("using System;"));
            listOfLines.Add(String.Format("using Renroria.Web.Controls;"));
            listOfLines.Add(String.Format(""));
            listOfLines.Add(String.Format("namespace {0}.Web.API", configuration.ProjectName));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("public partial class {0}", name));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));

            return listOfLines;
        }

        /// <summary>
        /// With loggers set, the parameter string is turned into a log call. "string userId, int
        /// count" gives the placeholders "{0}, {1}" and the values " userId" and " count", each cut
        /// from its first space, so the result is logger.ActionFormat("Search({0}, {1})", userId,
        /// count).
        /// </summary>
        internal static List<string> GenerateExtensionClassMethod(List<string> listOfLines, string name, string description, string parameters, Boolean loggers, string target)
        {
            if (String.IsNullOrEmpty(description))
            {
                description = String.Format("Extension Method {0}", name);
            }

            // Lists of two lines or fewer are left untrimmed. Longer lists are assumed to end with
            // the class and namespace braces, which each earlier call also leaves last.
            if (listOfLines.Count > 2)
            {
                listOfLines.RemoveAt(listOfLines.Count - 1);
                listOfLines.RemoveAt(listOfLines.Count - 1);
            }

            // No blank line is added when the method directly follows the class's opening brace,
            // so the first method sits right under it. An empty list throws here.
            if (listOfLines[listOfLines.Count - 1].Trim() != "{")
            {
                listOfLines.Add(String.Format(""));
            }
            listOfLines.Add(String.Format("/// <summary>"));
            listOfLines.Add(String.Format("/// {0}", description));
            listOfLines.Add(String.Format("/// </summary>"));
            listOfLines.Add(String.Format("public {0} {1}({2})", target, name, parameters));
            listOfLines.Add(String.Format("{{"));

            if (loggers)
            {
                // Entries are split on ", " or ",". A parameter without a space makes IndexOf
                // return -1, and Substring then throws ArgumentOutOfRangeException.
                var parameterList = parameters.Split(new string[] { ", ", "," }, StringSplitOptions.RemoveEmptyEntries).ToList();

                if (parameterList.Count > 0)
                {
                    var format = new List<string>();
                    for (int i = 0; i < parameterList.Count; i++) { format.Add("{" + i.ToString() + "}"); }
                    var parameterFormat = String.Join(", ", format);
                    var parameterValues = new List<string>();
                    for (int i = 0; i < parameterList.Count; i++) { parameterValues.Add(parameterList[i].Substring(parameterList[i].IndexOf(' '))); }
                    var parameterValue = String.Join(", ", parameterValues);

                    listOfLines.Add(String.Format("logger.ActionFormat(\"{0}({1})\",{2});", name, parameterFormat, parameterValue));
                }
                else
                {
                    listOfLines.Add(String.Format("logger.ActionFormat(\"{0}\");", name));
                }

                listOfLines.Add(String.Format(""));
            }

            listOfLines.Add(String.Format(@"throw new NotImplementedException();"));

            listOfLines.Add(String.Format(""));
            // The generated method returns a new target built from Driver, so the target type
            // needs a constructor that takes a driver.
            listOfLines.Add(String.Format("return new {0}(Driver);", target));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));

            return listOfLines;
        }
    }
}
