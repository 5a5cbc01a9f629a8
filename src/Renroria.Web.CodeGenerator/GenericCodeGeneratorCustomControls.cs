/*
 * Writes a minimal control class named after control.Type, derived from baseClass in the project's
 * Web.API namespace, whose constructor only forwards the driver and locator to the base.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.CodeGenerator
{
    internal class GenericCodeGeneratorCustomControls
    {
        /// <summary>
        /// control.Type becomes both the class and the constructor name, so it must be a valid C#
        /// identifier. A null configuration or control throws when it is first read.
        /// </summary>
        internal static List<string> GenerateCustomControlCodeLines(CodeGeneratorConfiguration configuration, ObjectRepositoryControl control, string baseClass)
        {
            var listOfLines = new List<string>();

            listOfLines.Add(String.Format("using OpenQA.Selenium;"));
            listOfLines.Add(String.Format("using Renroria.Web.Controls;"));
            listOfLines.Add(String.Format(""));
            listOfLines.Add(String.Format("namespace {0}.Web.API", configuration.ProjectName));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("public class {0} : {1}", control.Type, baseClass));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("public {0}(IWebDriver driver, By locator)", control.Type));
            listOfLines.Add(String.Format(": base(driver, locator)"));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));

            return listOfLines;
        }
    }
}
