/*
 * Helpers used when generating code from an object repository: they classify control type names by
 * prefix, derive control prefixes and names, and build the method-call chains that open a page.
 * They also escape strings, indent the generated lines and write them to disk. Control types are
 * recognised by prefix, so a type such as "WebButtonSubmit" counts as a WebButton. Navigation
 * paths are built by searching the repository's menus, components and pages for controls or menu
 * methods whose Target names the wanted page. The search then walks back from page to page until
 * it reaches a menu, a component or the landing page.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.Generator.Utilities
{
    public static class GeneratorUtilities
    {
        /// <summary>
        /// Base control type names; every check below matches a type that starts with one of them.
        /// None of these names is a prefix of another, so any type matches at most one of them.
        /// </summary>
        public static readonly string sWebButton = "WebButton";
        public static readonly string sWebLink = "WebLink";
        public static readonly string sWebTextBox = "WebTextBox";
        public static readonly string sWebRadioButton = "WebRadioButton";
        public static readonly string sWebCheckBox = "WebCheckBox";
        public static readonly string sWebComboBox = "WebComboBox";
        public static readonly string sWebListBox = "WebListBox";
        public static readonly string sWebFileBox = "WebFileBox";
        public static readonly string sWebEmailBox = "WebEmailBox";
        public static readonly string sWebTimeBox = "WebTimeBox";
        public static readonly string sWebDateBox = "WebDateBox";
        public static readonly string sWebNumberBox = "WebNumberBox";
        public static readonly string sWebUrlBox = "WebUrlBox";
        public static readonly string sWebSpinBox = "WebSpinBox";
        public static readonly string sWebRangeSlider = "WebRangeSlider";
        public static readonly string sWebLabel = "WebLabel";
        public static readonly string sWebTable = "WebTable";
        public static readonly string sWebPropertyGrid = "WebPropertyGrid";

        /// <summary>
        /// Short prefix for each base type; many input kinds share "txt".
        /// </summary>
        private static Dictionary<string, string> dicControlTypeChar = new Dictionary<string, string> {
            { sWebButton, "btn" },
            { sWebLink, "lnk" },
            { sWebTextBox, "txt" },
            { sWebRadioButton, "opt" },
            { sWebCheckBox, "chk" },
            { sWebComboBox, "cbo" },
            { sWebListBox, "lsb" },
            { sWebFileBox, "fil" },
            { sWebEmailBox, "txt" },
            { sWebTimeBox, "txt" },
            { sWebDateBox, "txt" },
            { sWebNumberBox, "txt" },
            { sWebUrlBox, "txt" },
            { sWebSpinBox, "txt" },
            { sWebRangeSlider, "txt" },
            { sWebLabel, "txt" },
            { sWebTable, "tbl" },
            { sWebPropertyGrid, "grd" }
        };
        /// <summary>
        /// A new list is built on each call, so callers may change it freely.
        /// </summary>
        public static List<string> GetListOfStandardControls()
        {
            return new List<string> {
              sWebButton,
              sWebLink,
              sWebTextBox,
              sWebRadioButton,
              sWebCheckBox,
              sWebComboBox,
              sWebListBox,
              sWebFileBox,
              sWebEmailBox,
              sWebTimeBox,
              sWebDateBox,
              sWebNumberBox,
              sWebUrlBox,
              sWebSpinBox,
              sWebRangeSlider,
              sWebLabel,
              sWebTable,
              sWebPropertyGrid
            };
        }

        /// <summary>
        /// The text escaped for a C# string literal of the generated code.
        /// </summary>
        public static string GetCSharpString(string value)
        {
            // Backslashes are doubled before quotes are escaped, so the backslashes added for
            // quotes are not doubled again. For example, a"b\ becomes a\"b\\. A null value returns
            // null.
            return value?.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        /// <summary>
        /// Re-indents generated lines with four spaces per brace level, tracking only lines that
        /// start with a brace.
        /// </summary>
        public static List<string> FormatCodeFile(List<string> listOfLines)
        {
            List<string> formattedListOfLines = new List<string>();

            string previousLine = "";
            int indentLevel = 0;

            foreach (string line in listOfLines)
            {
                string trimmedLine = line.Trim();

                // A closing brace is dedented before it is written, so it lines up with its
                // opening brace. If the level goes below zero, the loop adds no indentation.
                if (trimmedLine.StartsWith("}"))
                    indentLevel = indentLevel - 1;

                string indentation = "";
                for (int i = 0; i < indentLevel; i++)
                    indentation = indentation + "    ";

                // Constructor base-call lines sit one step deeper than the constructor signature.
                if (trimmedLine.StartsWith(": base"))
                    indentation = indentation + "    ";

                // A single-statement body after an if, else if or else line gets one extra step. A
                // following "{" or "if" line does not. For example, "if (x)" then "y();" gives "
                // y();" at level 0.
                if (!trimmedLine.StartsWith("{") && (previousLine.StartsWith("if") || previousLine.StartsWith("else if") || previousLine.StartsWith("else")) && !trimmedLine.StartsWith("if"))
                        indentation = indentation + "    ";

                string formattedLine = indentation + trimmedLine;
                // Trailing whitespace is dropped, so blank input lines come out empty.
                formattedListOfLines.Add(formattedLine.TrimEnd());

                // The level rises only after the brace line itself has been written.
                if (trimmedLine.StartsWith("{"))
                    indentLevel = indentLevel + 1;

                previousLine = trimmedLine;
            }

            return formattedListOfLines;
        }

        public static void SaveListOfLinesAsFile(string fileName, List<string> listOfLines, bool overwrite = true)
        {
            // An empty name is rejected here as well as null.
            if (string.IsNullOrEmpty(fileName))
                throw new ArgumentNullException("Filename must have a value...");

            // The directory must already exist, because nothing here creates it. A bare file name
            // is in the current directory.
            if (Path.GetDirectoryName(fileName) != "" && !Directory.Exists(Path.GetDirectoryName(fileName)))
                throw new DirectoryNotFoundException("Directory '"+ Path.GetDirectoryName(fileName) + "' must exist...");

            // If overwrite is false and the file exists, the call returns without writing and
            // without signalling.
            if (!overwrite && File.Exists(fileName))
                return;
   
            // StreamWriter creates the file or truncates an existing one, and each line is written
            // with the platform newline.
            using (StreamWriter outputFile = new StreamWriter(fileName))
            {
                foreach (string line in listOfLines)
                    outputFile.WriteLine(line);
            }
        }

        public static string GetDefaultControlPrefix(ObjectRepositoryControl control)
        {
            return GetDefaultControlPrefix(control.Type);
        }

        /// <summary>
        /// Returns null for a null or empty type and "ctr" for an unknown one. For example,
        /// "WebComboBox2" gives "cbo".
        /// </summary>
        public static string GetDefaultControlPrefix(string type)
        {
            if (!string.IsNullOrEmpty(type))
            {
                // Because no key is a prefix of another, the enumeration order of the dictionary
                // cannot change the result.
                string controlPrefix = dicControlTypeChar.FirstOrDefault(kv => type.StartsWith(kv.Key)).Value;
                if(!string.IsNullOrEmpty(controlPrefix))
                {
                    return controlPrefix;
                }
                else
                {
                    return "ctr";
                }
            }

            return null;
        }

        public static bool IsValidControlType(string value)
        {
            if (value == null)
                return false;

            // True when the value starts with any base type name.
            return GetListOfStandardControls().Any(value.StartsWith);
        }

        /// <summary>
        /// Types whose controls take a value when filling a form. Buttons, links, labels, tables
        /// and property grids are excluded.
        /// </summary>
        public static readonly List<string> listOfFillFormObjects = new List<string> {
                                sWebTextBox,
                                sWebFileBox,
                                sWebSpinBox,
                                sWebNumberBox,
                                sWebDateBox,
                                sWebTimeBox,
                                sWebUrlBox,
                                sWebEmailBox,
                                sWebRangeSlider,
                                sWebComboBox,
                                sWebListBox,
                                sWebRadioButton,
                                sWebCheckBox
                            };

        public static bool IsFillFormObject(string value)
        {
            if (value == null)
                return false;

            // Count with the method group calls value.StartsWith(entry) for each entry, so a
            // nonzero count means a prefix match.
            if (listOfFillFormObjects.Count(value.StartsWith) != 0)
                return true;

            return false;
        }

        public static readonly List<string> listOfLabelObjects = new List<string> {
                                sWebLabel
                            };
        public static bool IsLabelObject(string value)
        {
            if (value == null)
                return false;

            if (listOfLabelObjects.Count(value.StartsWith) != 0)
                return true;

            return false;
        }

        public static readonly List<string> listOfNavigationObjects = new List<string> {
                                sWebButton,
                                sWebLink
                            };
        public static bool IsNavigationObject(string value)
        {
            if (value == null)
                return false;

            if (listOfNavigationObjects.Count(value.StartsWith) != 0)
                return true;

            return false;
        }

        /// <summary>
        /// Unlike the list checks above, this tests only the WebButton prefix.
        /// </summary>
        public static bool IsButtonObject(string value)
        {
            if (value == null)
                return false;

            if (value.StartsWith(sWebButton))
                return true;

            return false;
        }

        public static bool IsLinkObject(string value)
        {
            if (value == null)
                return false;

            if (value.StartsWith(sWebLink))
                return true;

            return false;
        }

        public static readonly List<string> listOfRecordObjects = new List<string> {
                                sWebTable
                            };
        /// <summary>
        /// Tables are the only record type, and targets from them are activated with
        /// ActivateRecord.
        /// </summary>
        public static bool IsRecordObject(string value)
        {
            if (value == null)
                return false;

            if (listOfRecordObjects.Count(value.StartsWith) != 0)
                return true;

            return false;
        }

        public static readonly List<string> listOfBooleanObjects = new List<string> {
                                sWebRadioButton,
                                sWebCheckBox
                            };
        public static bool IsBooleanObject(string value)
        {
            if (value == null)
                return false;

            if (listOfBooleanObjects.Count(value.StartsWith) != 0)
                return true;

            return false;
        }

        /// <summary>
        /// Builds a member name from the base type without its first three characters plus the
        /// control name. For example, type "WebButton" and name "Save" give "ButtonSave". An
        /// unrecognised type returns the bare name.
        /// </summary>
        public static string GetControlName(ObjectRepositoryControl control)
        {
            if (IsValidControlType(control.Type))
            {
                string controlType = GetListOfStandardControls().First(s => control.Type.StartsWith(s)).Remove(0, 3);
                return controlType + control.Name;
            }
            return control.Name;
        }

        public static string GetMenuClassMethod(string name)
        {
            return $"Get{name}()";
        }

        public static string GetActivateMenuMethod(ObjectRepositoryMenuMethod menuMethod)
        {
            return $"Activate{menuMethod.Name}()";
        }

        public static string GetActivateMethod(ObjectRepositoryControl control)
        {
            return $"Activate{GetControlName(control)}()";
        }

        /// <summary>
        /// Options are read as "type;value". For example, name "Orders" with options "2;42" gives
        /// ActivateRecordOrders("2", "42"). Options without a semicolon, or with an empty first
        /// part, give type "0". Without a semicolon the value is empty.
        /// </summary>
        public static string GetActivateRecordMethod(ObjectRepositoryControl control)
        {
            string recordType = "";
            string recordValue = "";
            if (control.Options != null && control.Options.Contains(";") )
            {
                recordType = control.Options.Split(';')[0];
                recordValue = control.Options.Split(';')[1];
            }

            if (string.IsNullOrEmpty(recordType))
                recordType = "0";

            return $"ActivateRecord{control.Name}(\"{recordType}\", \"{recordValue}\")";
        }

        /// <summary>
        /// Returns a dot-joined chain of calls from the entry point to the page. It returns null
        /// when no route is found or the walk meets a page it has already visited.
        /// </summary>
        public static string GetPageNavigationPath(GenericObjectRepository objectRepository, ObjectRepositoryPage page)
        {
            return GetPageNavigationPath(objectRepository, page, new List<string>(), new HashSet<string>());
        }

        /// <summary>
        /// Segments are collected from the target backwards, and the first menu or component hit
        /// ends the walk. For example, page C opened by button "GoC" on page B, with B opened by
        /// menu "Main" method "OpenB", gives "GetMain().ActivateOpenB().ActivateButtonGoC()".
        /// </summary>
        private static string GetPageNavigationPath(GenericObjectRepository objectRepository, ObjectRepositoryPage page, List<string> path, HashSet<string> visited)
        {
            // A page met again on the way back is a cycle of page links with no way in.
            if (!visited.Add(page.Name))
                return null;

            string p = GetPageNavigationPathByMenu(objectRepository, page);
            if (!string.IsNullOrEmpty(p))
            {
                path.Add(p);
                return BuildPath(path);
            }

            p = GetPageNavigationPathByComponent(objectRepository, page);
            if (!string.IsNullOrEmpty(p))
            {
                path.Add(p);
                return BuildPath(path);
            }

            // The landing page needs no call, so the path gathered so far is returned. When the
            // target itself is the landing page, that path is empty.
            if (IsLandingPage(objectRepository, page))
                return BuildPath(path);

            p = GetPageNavigationPathByPage(objectRepository, page);
            if (!string.IsNullOrEmpty(p))
            {
                path.Add(p);
                // The recursion continues from the first other page that has a control targeting
                // this page.
                ObjectRepositoryPage nextPage = (from candidate in objectRepository.GetListOfPages() where candidate.Name != page.Name && candidate.ListOfControls.Any(c => c.Target == page.Name) select candidate).FirstOrDefault();
                if (nextPage != null)
                    return GetPageNavigationPath(objectRepository, nextPage, path, visited);
            }

            return null;
        }

        /// <summary>
        /// Reverses the list in place into entry-to-target order, then joins it with dots.
        /// </summary>
        private static string BuildPath(List<string> path)
        {
            path.Reverse();
            return string.Join(".",path);
        }

        /// <summary>
        /// The first page in the repository counts as the landing page, compared by GetHashCode. A
        /// repository with no pages makes every page a landing page.
        /// </summary>
        public static bool IsLandingPage(GenericObjectRepository objectRepository, ObjectRepositoryPage page)
        {
            ObjectRepositoryPage landingPage = (from lp in objectRepository.GetListOfPages() select lp).FirstOrDefault();
            if (landingPage != null)
                return landingPage.GetHashCode() == page.GetHashCode();

            return true;
        }

        /// <summary>
        /// Takes the first menu that targets the page. Within that menu, a menu method is preferred
        /// over a control, and the result is qualified with the menu getter.
        /// </summary>
        public static string GetPageNavigationPathByMenu(GenericObjectRepository objectRepository, ObjectRepositoryPage definition)
        {
            ObjectRepositoryMenu menu = (from m in objectRepository.GetListOfMenus() where m.ListOfControls.Any(c => c.Target == definition.Name) || m.ListOfMenuMethods.Any(c => c.Target == definition.Name) select m).FirstOrDefault();
            if (menu != null)
            {
                ObjectRepositoryMenuMethod menuMethod = (from method in menu.ListOfMenuMethods where method.Target == definition.Name select method).FirstOrDefault();       
                if (menuMethod != null)
                    return string.Format("{0}.{1}", GetMenuClassMethod(menu.Name), GetActivateMenuMethod(menuMethod));

                ObjectRepositoryControl control = (from c in menu.ListOfControls where c.Target == definition.Name select c).FirstOrDefault();
                if (control != null)
                    return string.Format("{0}.{1}", GetMenuClassMethod(menu.Name), GetActivateMethod(control));
            }

            return null;
        }

        public static string GetPageNavigationPathByComponent(GenericObjectRepository objectRepository, ObjectRepositoryPage definition)
        {
            // The First call below cannot fail, because the component was chosen for having such a
            // control.
            ObjectRepositoryComponent component = (from comp in objectRepository.GetListOfComponents() where comp.ListOfControls.Any(c => c.Target == definition.Name) select comp).FirstOrDefault();
            if (component != null)
            {
                ObjectRepositoryControl control = (from c in component.ListOfControls where c.Target == definition.Name select c).First();
                // Record controls return an ActivateRecord call without the component getter in
                // front. Other controls are qualified with it.
                if (IsRecordObject(control.Type))
                    return GetActivateRecordMethod(control);
                else
                    return string.Format("{0}.{1}", GetMenuClassMethod(component.Name), GetActivateMethod(control));
            }

            return null;
        }

        public static string GetPageNavigationPathByPage(GenericObjectRepository objectRepository, ObjectRepositoryPage definition)
        {
            // Controls on the page itself are skipped, so a page linking to itself is not its own
            // route.
            ObjectRepositoryPage page = (from p in objectRepository.GetListOfPages() where p.Name != definition.Name && p.ListOfControls.Any(c => c.Target == definition.Name) select p).FirstOrDefault();
            if (page != null)
            {
                ObjectRepositoryControl control = (from c in page.ListOfControls where c.Target == definition.Name select c).First();
                if (IsRecordObject(control.Type))
                    return GetActivateRecordMethod(control);
                else
                    return GetActivateMethod(control);
            }

            return null;
        }
    }
}
