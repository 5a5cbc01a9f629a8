/*
 * Turns a ScriptBuilderConfiguration into the source lines of an NUnit fixture, returned
 * unindented as a list of strings. GenerateTestScriptCodeLines checks the required fields, then
 * appends the sections in order: usings, namespace, attributes, class header, user model, getter
 * fields, OneTimeSetup and tests. Inside OneTimeSetup the login lines create basePage, and the
 * command sequence chains page calls from it into numbered frontPage variables. Validation steps
 * are skipped there, and each one becomes its own [Test] method instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Renroria.ScriptBuilder.Generator
{
    public class ScriptBuilderGenerator
    {
        #region Public Methods

        /// <summary>
        /// Throws ArgumentNullException when Name, ObjectRepositoryNameSpace,
        /// ObjectRepositoryTestsNameSpace or SolutionName is null or empty; Description,
        /// Identifier, Category and SolutionSubName may be empty.
        /// </summary>
        public static List<string> GenerateTestScriptCodeLines(ScriptBuilderConfiguration configuration)
        {
            if (String.IsNullOrEmpty(configuration.Name))
            {
                throw new ArgumentNullException("Configuration 'Name' must have a value...");
            }

            if (String.IsNullOrEmpty(configuration.ObjectRepositoryNameSpace))
            {
                throw new ArgumentNullException("Configuration 'ObjectRepositoryNameSpace' must have a value...");
            }

            if (String.IsNullOrEmpty(configuration.ObjectRepositoryTestsNameSpace))
            {
                throw new ArgumentNullException("Configuration 'ObjectRepositoryTestsNameSpace' must have a value...");
            }

            if (String.IsNullOrEmpty(configuration.SolutionName))
            {
                throw new ArgumentNullException("Configuration 'SolutionName' must have a value...");
            }

            // The getter fields are emitted before OneTimeSetup, which assigns them. The two
            // closing braces at the end close the class and then the namespace.
            var listOfCodeLines = new List<string>();
            listOfCodeLines.AddRange(CreateTestScriptUsings(configuration));
            listOfCodeLines.Add(String.Format(@"namespace {0}", configuration.ObjectRepositoryTestsNameSpace));
            listOfCodeLines.Add(String.Format(@"{{"));

            listOfCodeLines.AddRange(CreateTestScriptAttributes(configuration));
            listOfCodeLines.Add(String.Format(@"public class {0} : BaseTestFixture", configuration.Name));
            listOfCodeLines.Add(String.Format(@"{{"));

            listOfCodeLines.AddRange(CreateTestScriptUserModel(configuration));
            listOfCodeLines.AddRange(CreateTestScriptVaribles(configuration));
            listOfCodeLines.AddRange(CreateTestScriptSetup(configuration));
            listOfCodeLines.AddRange(CreateTestScriptTests(configuration));

            listOfCodeLines.Add(String.Format(@"}}"));
            listOfCodeLines.Add(String.Format(@"}}"));

            return listOfCodeLines;
        }

        #endregion

        #region Internal Methods

        /// <summary>
        /// Emits the two fixed NUnit usings, then the repository namespace, then one empty line
        /// before the namespace declaration.
        /// </summary>
        internal static List<string> CreateTestScriptUsings(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();
            listOfCodeLines.Add(String.Format(@"using NUnit.Framework;"));
            listOfCodeLines.Add(String.Format(@"using Renroria.NUnit.Utilities;"));
            listOfCodeLines.Add(String.Format(@"using {0};", configuration.ObjectRepositoryNameSpace));
            listOfCodeLines.Add(String.Format(@""));

            return listOfCodeLines;
        }

        internal static List<string> CreateTestScriptAttributes(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();
            // Called from GenerateTestScriptCodeLines, this check always passes, so SolutionName
            // is always the first category; it is emitted without escaping.
            if (!String.IsNullOrEmpty(configuration.SolutionName))
            {
                listOfCodeLines.Add(String.Format(@"[Category(""{0}"")]", configuration.SolutionName));
            }

            if (!String.IsNullOrEmpty(configuration.Category))
            {
                // Quotes and backslashes of the typed text are escaped for the string literal.
                listOfCodeLines.Add(String.Format(@"[Category(""{0}"")]", configuration.Category.Replace("\\", "\\\\").Replace("\"", "\\\"")));
            }

            if (!String.IsNullOrEmpty(configuration.Identifier))
            {
                listOfCodeLines.Add(String.Format(@"[TestcaseID(""{0}"")]", configuration.Identifier));
            }

            if (!String.IsNullOrEmpty(configuration.Description))
            {
                // Backslashes are doubled before quotes are escaped, so the backslash added in
                // front of a quote is not doubled again: a"b\ becomes a\"b\\.
                listOfCodeLines.Add(String.Format(@"[Description(""{0}"")]", configuration.Description.Replace("\\", "\\\\").Replace("\"", "\\\"")));
            }

            return listOfCodeLines;
        }

        /// <summary>
        /// Emits one private field per getter step, in step order. For example, ReturnValue "int"
        /// with Name "count = GetCount()" gives "private int count;".
        /// </summary>
        internal static List<string> CreateTestScriptVaribles(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();

            foreach (var actionword in configuration.ListOfActionwords)
            {
                if (IsActionwordGetter(actionword))
                {
                    listOfCodeLines.Add(String.Format(@"{0}", GetActionwordVariable(actionword)));
                }
            }

            return listOfCodeLines;
        }

        internal static List<string> CreateTestScriptUserModel(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();
            // SolutionName "Shop" and SolutionSubName "Admin" give "private ShopAdminUserModel
            // userModel = ShopAdminUserModelFactory.Default();"; a null SubName formats as empty,
            // giving ShopUserModel.
            listOfCodeLines.Add(String.Format(@"private {0}{1}UserModel userModel = {0}{1}UserModelFactory.Default();", configuration.SolutionName, configuration.SolutionSubName));
            listOfCodeLines.Add(String.Format(@""));

            return listOfCodeLines;
        }

        internal static List<string> CreateTestScriptSetup(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();
            listOfCodeLines.Add(String.Format(@""));
            listOfCodeLines.Add(String.Format(@"protected override void OneTimeSetup()"));
            listOfCodeLines.Add(String.Format(@"{{"));

            listOfCodeLines.AddRange(CreateTestScriptLoginSequence(configuration));
            listOfCodeLines.AddRange(CreateTestScriptCommandSequence(configuration));

            listOfCodeLines.Add(String.Format(@"}}"));

            return listOfCodeLines;
        }

        internal static List<string> CreateTestScriptLoginSequence(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();
            // Creates basePage, the page that getters read from until the first page call, and the
            // start of the first frontPage chain.
            listOfCodeLines.Add(String.Format(@"Login{0}Page loginPage = new Login{0}Page(Controller.Driver);", configuration.SolutionSubName));
            listOfCodeLines.Add(String.Format(@"var basePage = loginPage.Login(userModel.UserId, userModel.Password);"));
            listOfCodeLines.Add(String.Format(@""));

            return listOfCodeLines;
        }

        /// <summary>
        /// Turns each non-validation step into setup lines. Throws ArgumentNullException for any
        /// step whose Name or ReturnValue is empty, including validation steps.
        /// </summary>
        internal static List<string> CreateTestScriptCommandSequence(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();

            // Each time a closed statement is followed by a non-getter, a new frontPageN variable
            // is started from the previous one, so the counter tracks the page currently in use.
            int pageCounter = 1;
            // The first non-getter starts the chain from basePage, whatever steps come before it.
            bool isChainStarted = false;
            // The last line is a page chain still open for a further "." call.
            bool isStatementOpen = false;

            // Example: page calls OpenMenu() and Click(), then getter "title = GetTitle()", then a
            // validation give "var frontPage1 = basePage.OpenMenu()", ".Click();", "" and "title =
            // frontPage1.GetTitle();"; the validation adds nothing here.
            for (int i = 0; i < configuration.ListOfActionwords.Count; i++)
            {
                var actionword = configuration.ListOfActionwords[i];

                if (String.IsNullOrEmpty(actionword.Name))
                {
                    throw new ArgumentNullException("Actionword 'Name' must have a value...");
                }

                if (String.IsNullOrEmpty(actionword.ReturnValue))
                {
                    throw new ArgumentNullException("Actionword 'ReturnValue' must have a value...");
                }

                // Validation steps produce no line and leave pageCounter, isChainStarted and
                // isStatementOpen unchanged.
                if (!IsActionwordValidation(actionword))
                {
                    bool isActionwordGetter = IsActionwordGetter(actionword);

                    string frontPageVariable = "";
                    string actionwordName = actionword.Name;
                    string actionwordEnding = "";

                    // A non-getter starts the chain from basePage, continues an open chain with
                    // "." or, after a closed statement, starts a fresh page variable from the
                    // current one.
                    if (!isActionwordGetter)
                    {
                        if (!isChainStarted)
                        {
                            frontPageVariable = @"var " + GetFrontPageVariable(pageCounter) + " = basePage.";
                        }
                        else if (isStatementOpen)
                        {
                            frontPageVariable = @".";
                        }
                        else
                        {
                            listOfCodeLines.Add(@"");
                            frontPageVariable = @"var " + GetFrontPageVariable(pageCounter + 1) + " = " + GetFrontPageVariable(pageCounter) + ".";
                            pageCounter++;
                        }
                    }

                    // A getter is a separate statement, so an open page chain is closed first by
                    // appending ";" to its last line, followed by a blank line.
                    if (isActionwordGetter && isStatementOpen)
                    {
                        listOfCodeLines[listOfCodeLines.Count - 1] += ";";
                        listOfCodeLines.Add(@"");
                    }

                    if (isActionwordGetter)
                    {
                        // A getter Name has the form "field = Call()"; inserting the page
                        // variable after " = " makes it read from the current page, basePage
                        // until a chain has started. The spaces around "=" are required.
                        actionwordName = actionwordName.Replace(" = ", " = " + (isChainStarted ? GetFrontPageVariable(pageCounter) : "basePage") + ".");
                    }

                    // A page call directly before a validation ends its statement; the next page
                    // call then starts frontPage(N+1) from frontPageN after a blank line.
                    if (configuration.ListOfActionwords.Count > i + 1)
                    {
                        if (IsActionwordValidation(configuration.ListOfActionwords[i + 1]))
                        {
                            actionwordEnding = ";";
                        }
                    }

                    // The last step and every getter also end their statement; any other page call
                    // stays open for the next "." call.
                    if (i + 1 == configuration.ListOfActionwords.Count | isActionwordGetter)
                    {
                        actionwordEnding = ";";
                    }

                    listOfCodeLines.Add(frontPageVariable + actionwordName + actionwordEnding);

                    // The state is updated only after the line is added, so the checks above
                    // always see the state left by the previous non-validation step.
                    isStatementOpen = !isActionwordGetter && actionwordEnding == "";
                    isChainStarted = isChainStarted || !isActionwordGetter;
                }
            }

            return listOfCodeLines;
        }

        /// <summary>
        /// Each validation step becomes a test method numbered from 1 whose only statement is its
        /// formatted assert; fixture Name "Search" gives Search_Expected_Successfully_Validation1,
        /// then Validation2, and so on.
        /// </summary>
        internal static List<string> CreateTestScriptTests(ScriptBuilderConfiguration configuration)
        {
            var listOfCodeLines = new List<string>();

            int testsCounter = 1;

            foreach (var actionword in configuration.ListOfActionwords)
            {
                if (IsActionwordValidation(actionword))
                {
                    listOfCodeLines.Add(String.Format(@""));
                    listOfCodeLines.Add(String.Format(@"[Test]"));
                    listOfCodeLines.Add(String.Format(@"public void {0}_Expected_Successfully_Validation{1}()", configuration.Name, testsCounter.ToString()));
                    listOfCodeLines.Add(String.Format(@"{{"));

                    listOfCodeLines.Add(CreateFormattedValidationAssert(actionword.Name));

                    listOfCodeLines.Add(String.Format(@"}}"));

                    testsCounter++;
                }
            }

            // A counter still at 1 means there were no validation steps, so a single Execution
            // test with an empty body is emitted instead.
            if (testsCounter == 1)
            {
                listOfCodeLines.Add(String.Format(@""));
                listOfCodeLines.Add(String.Format(@"[Test]"));
                listOfCodeLines.Add(String.Format(@"public void {0}_Expected_Successfully_Execution()", configuration.Name));
                listOfCodeLines.Add(String.Format(@"{{"));

                listOfCodeLines.Add(String.Format(@"}}"));
            }

            return listOfCodeLines;
        }

        /// <summary>
        /// "AssertNotNull(a, b)" gives "Assert.That(a, Is.Not.Null, b);", and "AssertEqualTo(0.5,
        /// x, y)" gives "Assert.That(x, Is.EqualTo(0.5), y);".
        /// </summary>
        internal static string CreateFormattedValidationAssert(string actionword)
        {
            // Every "Assert" is removed and the text is split on parentheses and commas, so a
            // comma or parenthesis inside an argument changes the count of parts.
            var parameters = actionword.Replace(@"Assert", String.Empty).Split(new char[] { '(', ')', ',' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            if (parameters.Count == 3)
            {
                // Every "Not" in the constraint name gets a dot, so NotNull becomes Not.Null.
                string type = parameters[0].Trim().Replace("Not", "Not.");
                string actual = parameters[1].Trim();
                string expected = parameters[2].Trim();

                return String.Format(@"Assert.That({0}, Is.{1}, {2});", actual, type, expected);
            }
            if (parameters.Count == 4)
            {
                // With four parts, the second one is placed in parentheses after the constraint
                // name.
                string type = parameters[0].Trim().Replace("Not", "Not.");
                string tolarance = parameters[1].Trim();
                string actual = parameters[2].Trim();
                string expected = parameters[3].Trim();

                return String.Format(@"Assert.That({0}, Is.{1}({2}), {3});", actual, type, tolarance, expected);
            }

            // Any count other than 3 or 4 throws ArgumentException.
            throw new System.ArgumentException("Invalid number of arguments in action...");
        }

        /// <summary>
        /// A pageId of 1 gives "frontPage1"; the command sequence raises the number each time it
        /// starts a new chain.
        /// </summary>
        internal static string GetFrontPageVariable(int pageId)
        {
            return "frontPage" + pageId.ToString();
        }

        internal static string GetActionwordVariable(ScriptBuilderConfigurationActionword actionword)
        {
            // The field name is the trimmed text before the first "="; "title = GetTitle()" with
            // ReturnValue "string" gives "private string title;".
            if (!actionword.Name.Contains("="))
            {
                throw new ArgumentNullException(@"Actionword 'Name' must have an equal sign in value...");
            }

            return "private " + actionword.ReturnValue + " " + actionword.Name.Substring(0, actionword.Name.IndexOf("=")).Trim() + ";";
        }

        internal static bool IsActionwordGetter(ScriptBuilderConfigurationActionword actionword)
        {
            // The comparison is exact and case-sensitive, so "String" or "Int32" make a step a
            // page call.
            if (actionword.ReturnValue == "string" || actionword.ReturnValue == "int" || actionword.ReturnValue == "double" || actionword.ReturnValue == "bool")
            {
                return true;
            }

            return false;
        }

        internal static bool IsActionwordValidation(ScriptBuilderConfigurationActionword actionword)
        {
            // Type is compared with the int value of ActionwordTypeIds.Validation; any other value
            // makes the step a setup step.
            if (actionword.Type == (int)ActionwordTypeIds.Validation)
            {
                return true;
            }

            return false;
        }

        #endregion
    }
}
