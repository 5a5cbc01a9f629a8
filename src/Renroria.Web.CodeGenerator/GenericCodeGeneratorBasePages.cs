/*
 * Builds the C# source of the generated test project's shared page-object classes and returns each
 * file as a list of unindented lines. Two methods write their classes directly from the object
 * repository and configuration: a BasePage that holds one member per menu and component, and a
 * LoginPage whose controls and Login steps come from the configured commands. The other generators
 * load a resource snippet, split it into lines and substitute its $-tokens in a fixed order, with
 * $namespace always first. Every method returns a new list that the caller owns.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Generator.Utilities;

namespace Renroria.Web.CodeGenerator
{
    internal class GenericCodeGeneratorBasePages
    {
        /// <summary>
        /// Walks the menus and then the components three times: once for fields, once for
        /// constructor assignments and once for getters. A Name serves as both type and member
        /// name, so a menu "MainMenu" yields "public MainMenu MainMenu;", "MainMenu = new
        /// MainMenu(driver);" and "public MainMenu GetMainMenu()". Duplicate names give duplicate
        /// members in the output.
        /// </summary>
        internal static List<string> GenerateBasePageCodeLines(GenericObjectRepository objectRepository, CodeGeneratorConfiguration configuration)
        {
            // A null repository or configuration is rejected with an ArgumentException before any
            // line is built.
            if (objectRepository == null)
            {
                throw new ArgumentException(String.Format("ObjectRepository must have a value..."));
            }

            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = new List<string>();

            listOfLines.Add(String.Format("using OpenQA.Selenium;"));
            listOfLines.Add(String.Format("using System;"));
            listOfLines.Add(String.Format(""));
            listOfLines.Add(String.Format("namespace {0}", configuration.NameSpaceRepository));
            // In a format string "{{" stands for a literal "{", so String.Format emits a single
            // brace here and in the other brace lines.
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("public partial class {0} : {1}", "BasePage", "PageObject"));
            listOfLines.Add(String.Format("{{"));

            foreach (var menu in objectRepository.GetListOfMenus())
            {
                listOfLines.Add(String.Format("public {0} {0};", menu.Name));
            }

            foreach (var component in objectRepository.GetListOfComponents())
            {
                listOfLines.Add(String.Format("public {0} {0};", component.Name));
            }

            listOfLines.Add(String.Format(""));
            // The generated constructor passes both the driver and the PageIdentifier to the
            // PageObject base, then creates each menu and component with the same driver.
            listOfLines.Add(String.Format("public {0}(IWebDriver driver, {1} pageIdentifier)", "BasePage", "PageIdentifier"));
            listOfLines.Add(String.Format(": base(driver, pageIdentifier)"));
            listOfLines.Add(String.Format("{{"));

            foreach (var menu in objectRepository.GetListOfMenus())
            {
                listOfLines.Add(String.Format("{0} = new {0}(driver);", menu.Name));
            }

            foreach (var component in objectRepository.GetListOfComponents())
            {
                listOfLines.Add(String.Format("{0} = new {0}(driver);", component.Name));
            }

            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format(""));

            foreach (var menu in objectRepository.GetListOfMenus())
            {
                listOfLines.Add(String.Format("public {0} Get{0}()", menu.Name));
                listOfLines.Add(String.Format("{{"));
                listOfLines.Add(String.Format("return {0};", menu.Name));
                listOfLines.Add(String.Format("}}"));
                listOfLines.Add(String.Format(""));
            }

            foreach (var component in objectRepository.GetListOfComponents())
            {
                listOfLines.Add(String.Format("public {0} Get{0}()", component.Name));
                listOfLines.Add(String.Format("{{"));
                listOfLines.Add(String.Format("return {0};", component.Name));
                listOfLines.Add(String.Format("}}"));
                listOfLines.Add(String.Format(""));
            }

            // These two braces close the class and then the namespace.
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));

            return listOfLines;
        }

        /// <summary>
        /// Only the configuration is checked for null. A null objectRepository throws a
        /// NullReferenceException when its pages are read.
        /// </summary>
        internal static List<string> GenerateLoginPageCodeLines(GenericObjectRepository objectRepository, CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            // The first repository page becomes the return type of Login. With no pages,
            // FirstOrDefault gives null and BasePage is used in both the signature and the return
            // statement.
            ObjectRepositoryPage loginPage = objectRepository.GetListOfPages().FirstOrDefault();

            var listOfLines = new List<string>();

            listOfLines.Add(String.Format("using OpenQA.Selenium;"));
            listOfLines.Add(String.Format("using Renroria.Logger;"));
            listOfLines.Add(String.Format("using System;"));
            listOfLines.Add(String.Format("using Renroria.Web.Controls;"));
            listOfLines.Add(String.Format(""));
            listOfLines.Add(String.Format("namespace {0}", configuration.NameSpaceRepository));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("public class {0} : {1}", "LoginPage", "PageObject"));
            listOfLines.Add(String.Format("{{"));
            listOfLines.Add(String.Format("static ILogger logger = LoggerFactory.Create(typeof({0}));", "LoginPage"));
            listOfLines.Add(String.Format(""));
            listOfLines.Add(String.Format("public {0}(IWebDriver driver)", "LoginPage"));
            // The generated LoginPage has no page identity of its own and hands the base a
            // PageIdentifier built from three nulls.
            listOfLines.Add(String.Format(": base(driver, new {0}(null, null, null)) {{ }}", "PageIdentifier"));
            listOfLines.Add(String.Format(""));

            // With commands, each one becomes a control member through GenerateControlCodeLines.
            // Without any, commented-out user id, password and submit members are written as a
            // template to fill in.
            if (configuration.ListOfCommands.Count > 0)
            {
                foreach (var command in configuration.ListOfCommands)
                {
                    listOfLines.AddRange(GenericCodeGeneratorContainers.GenerateControlCodeLines(command));
                }
            }
            else
            {
                listOfLines.Add(String.Format("//protected WebTextBox txtUserId {{ get {{ return new WebTextBox(Driver, By.Id(\"userId\")); }} }}"));
                listOfLines.Add(String.Format("//protected WebTextBox txtPassword {{ get {{ return new WebTextBox(Driver, By.Id(\"password\")); }} }}"));
                listOfLines.Add(String.Format("//protected WebButton btnSubmit {{ get {{ return new WebButton(Driver, By.Id(\"submit\")); }} }}"));
            }

            listOfLines.Add(String.Format(""));

            if (loginPage != null)
            {
                listOfLines.Add(String.Format("public {0} Login(string userId, string password)", loginPage.Name));
            }
            else
            { 
                 listOfLines.Add(String.Format("public {0} Login(string userId, string password)", "BasePage"));
            }
           
            listOfLines.Add(String.Format("{{"));
            // The logging statement goes through GenerateLogger rather than being added as
            // written.
            listOfLines.Add(GenericCodeGeneratorContainers.GenerateLogger("logger.ActionFormat(\"Login( {0} )\", userId);"));
            listOfLines.Add(String.Format(""));

            // order counts only fill-form commands. The first fills userId, the second password,
            // and later ones their escaped command.Value. For [user (fill), go (navigation), pass
            // (fill), domain (fill)] the output is user.Enter(userId), go.Click(),
            // pass.Enter(password), domain.Enter("…"). Commands of any other type add nothing to
            // Login.
            int order = 1;
            if (configuration.ListOfCommands.Count > 0)
            {
                foreach (var command in configuration.ListOfCommands)
                {
                    if (GeneratorUtilities.IsNavigationObject(command.Type))
                    {
                        listOfLines.Add(String.Format("{0}{1}.Click();", GeneratorUtilities.GetDefaultControlPrefix(command.Type), command.Name));
                    }
                    else if (GeneratorUtilities.IsFillFormObject(command.Type))
                    {
                        if (order == 1)
                        {
                            listOfLines.Add(String.Format("{0}{1}.Enter(userId);", GeneratorUtilities.GetDefaultControlPrefix(command.Type), command.Name));
                        }
                        else if (order == 2)
                        {
                            listOfLines.Add(String.Format("{0}{1}.Enter(password);", GeneratorUtilities.GetDefaultControlPrefix(command.Type), command.Name));
                        }
                        else
                        {
                            // command.Value is escaped for the string literal.
                            listOfLines.Add(String.Format("{0}{1}.Enter(\"{2}\");", GeneratorUtilities.GetDefaultControlPrefix(command.Type), command.Name, GeneratorUtilities.GetCSharpString(command.Value)));
                        }
                        // The counter advances only in the fill branch, so clicks between fields
                        // do not shift which field gets the password.
                        order = order + 1;
                    }
                }
            }
            else
            {
                listOfLines.Add(String.Format("//txtUserId.Enter(userId);"));
                listOfLines.Add(String.Format("//txtPassword.Enter(password);"));
                listOfLines.Add(String.Format("//btnSubmit.Click();"));
            }

            listOfLines.Add(String.Format(""));
            // The return must match the type chosen for the signature. A repository page is
            // constructed with Driver alone, while the BasePage fallback also needs a
            // PageIdentifier.
            if (loginPage != null)
            {
                listOfLines.Add(String.Format("return new {0}(Driver);", loginPage.Name));
            }
            else
            {
                listOfLines.Add(String.Format("return new {0}(Driver, new {1}(null, null, null));", "BasePage", "PageIdentifier"));
            }
            // These three braces close the Login method, the class and the namespace.
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));
            listOfLines.Add(String.Format("}}"));

            return listOfLines;
        }
        
        /// <summary>
        /// The base-menu class comes entirely from a resource snippet. Only the namespace, class
        /// name and base class are substituted.
        /// </summary>
        internal static List<string> GenerateBaseMenuPageCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.BaseMenuPageSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            ReplaceTokenIntListOfLines(listOfLines, "$name", "BaseMenu");
            // "$baseName" does not start with "$name" (Replace is case-sensitive), so the
            // replacement above leaves it for this call.
            ReplaceTokenIntListOfLines(listOfLines, "$baseName", "PageObject");

            return listOfLines;
        }

        internal static List<string> GenerateBaseComponentPageCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.BaseComponentPageSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            // The same order as for the menu snippet applies here, so $namespace is consumed
            // before the shorter $name token can match inside it.
            ReplaceTokenIntListOfLines(listOfLines, "$name", "BaseComponent");
            ReplaceTokenIntListOfLines(listOfLines, "$baseName", "PageObject");

            return listOfLines;
        }

        internal static List<string> GenerateBaseModelCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.BaseModelSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            // Only $namespace and $name are replaced in the model snippet.
            ReplaceTokenIntListOfLines(listOfLines, "$name", "BaseModel");

            return listOfLines;
        }

        internal static List<string> GeneratePageObjectCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.PageObjectSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            ReplaceTokenIntListOfLines(listOfLines, "$name", "PageObject");
            // $identifier becomes "PageIdentifier", the same name GeneratePageIdentifierCodeLines
            // gives its class, so the two generated files refer to each other.
            ReplaceTokenIntListOfLines(listOfLines, "$identifier", "PageIdentifier");

            return listOfLines;
        }

        internal static List<string> GenerateSettingsCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.SettingsSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            ReplaceTokenIntListOfLines(listOfLines, "$name", "Settings");

            return listOfLines;
        }

        internal static List<string> GeneratePageIdentifierCodeLines(CodeGeneratorConfiguration configuration)
        {
            if (configuration == null)
            {
                throw new ArgumentException(String.Format("Configuration must have a value..."));
            }

            var listOfLines = GenerateSnippetListOfLines(Resource.PageIdentifierSnippet);

            ReplaceTokenIntListOfLines(listOfLines, "$namespace", configuration.NameSpaceRepository);
            ReplaceTokenIntListOfLines(listOfLines, "$name", "PageIdentifier");

            return listOfLines;
        }

        /// <summary>
        /// Splits only on "\r\n", so a snippet stored with bare "\n" endings stays one element that
        /// contains newlines. StringSplitOptions.None keeps blank lines, and a trailing CRLF yields
        /// a final empty string. A null value throws.
        /// </summary>
        internal static List<string> GenerateSnippetListOfLines(string value)
        {
            return value.Split(new string[] { "\r\n" }, StringSplitOptions.None).ToList();
        }

        /// <summary>
        /// Changes the list in place and returns that same list. string.Replace is ordinal and
        /// ignores token boundaries, so "$namespace" must be replaced before "$name". Otherwise
        /// "$namespace" would become "BaseMenuspace".
        /// </summary>
        internal static List<string> ReplaceTokenIntListOfLines(List<string> listOfLines, string key, string value)
        {
            for (var i = 0; i < listOfLines.Count; i++)
            {
                listOfLines[i] = listOfLines[i].Replace(key, value);
            }
            return listOfLines;
        }
    }
}
