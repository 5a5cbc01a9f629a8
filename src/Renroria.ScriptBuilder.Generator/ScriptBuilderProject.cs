/*
 * Parses an object repository from a directory and keeps a second, in-memory repository holding
 * one "ValidationPage" container with four assertion methods. UpdateListsOfActionWords chooses a
 * container by page name, filters its methods through IsFilterMatched and IsMethodOmitted, and
 * turns each surviving method into an action word with CreateActionword. The Type of each action
 * word records which ActionwordTypeIds branch produced it. GetListOfMethodArguments takes such a
 * type id, page and bare method name back to the parameter names and types. The validation
 * container stays empty until LoadObjectRepositoryFiles runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renroria.Web.ObjectRepositoryParser;


namespace Renroria.ScriptBuilder.Generator
{
    /// <summary>
    /// Values run from Login = 0 to Validation = 5. They are cast to int and stored as an action
    /// word's Type. GetListOfMethodArguments switches on the same ints, so reordering these values
    /// changes the stored ids.
    /// </summary>
    public enum ActionwordTypeIds { Login, Global, Component, Menu, Page, Validation }
    
    public class ScriptBuilderProject
    {
        /// <summary>
        /// Holds the natives, menus, components and pages parsed from disk that every lookup except
        /// validation reads.
        /// </summary>
        protected ObjectRepositoryParserProject objectRepository;
        /// <summary>
        /// Holds only the "ValidationPage" container that LoadObjectRepositoryPostProcess adds.
        /// </summary>
        protected ObjectRepositoryParserProject objectRepositoryValidation;

        public ScriptBuilderProject()
        {
            objectRepository = new ObjectRepositoryParserProject();
            objectRepositoryValidation = new ObjectRepositoryParserProject();
        }
        
        /// <summary>
        /// Order matters: the parsed repository is loaded first, then the validation container is
        /// cleared and rebuilt, so UpdateListsOfActionWords and GetListOfMethodArguments see both
        /// together.
        /// </summary>
        public void LoadObjectRepositoryFiles(string directory)
        {
            objectRepository.LoadObjectRepository(directory);
            // The validation page is built anew on every load, so each assertion is listed once.
            objectRepositoryValidation.listOfPages.Clear();
            LoadObjectRepositoryPostProcess();
        }
        
        /// <summary>
        /// Branches are tried in a fixed order: empty name, then menu, component and page. A name
        /// found in more than one category resolves to the first of these. A name matching none of
        /// them, and not "ValidationPage", returns an empty list.
        /// </summary>
        public List<ScriptBuilderConfigurationActionword> UpdateListsOfActionWords(string pageName, string methodName)
        {
            List<ScriptBuilderConfigurationActionword> actionword = new List<ScriptBuilderConfigurationActionword>();

            if (String.IsNullOrEmpty(pageName))
            {
                // Takes only the first native whose name starts with "Login", case-sensitively.
                ObjectRepositoryParserContainer container = objectRepository.listOfNatives.FirstOrDefault(n => n.Name.StartsWith("Login"));
                
                if (container != null)
                {
                    // FirstOrDefault yields at most one login action word, even when several
                    // methods pass the filter.
                    ObjectRepositoryParserMethod method = container.listOfMethods.FirstOrDefault(m => IsFilterMatched(m, methodName));

                    if (method != null)
                        actionword.Add(CreateActionword(container, method, (int)ActionwordTypeIds.Login));
                }
            }
            else if (this.objectRepository.ContainsMenu(pageName))
            {
                ObjectRepositoryParserContainer container = this.objectRepository.GetMenu(pageName);
           
                // Global action words from the native base class come before the container's own
                // methods in the result.
                if (this.objectRepository.ContainsNative(container.BaseClass))
                    actionword.AddRange(GetGlobalActionWords(container, methodName));
                
                foreach (ObjectRepositoryParserMethod method in container.listOfMethods)
                {
                    if (IsFilterMatched(method, methodName))
                        actionword.Add(CreateActionword(container, method, (int)ActionwordTypeIds.Menu));
                }
            }
            else if (this.objectRepository.ContainsComponent(pageName))
            {
                // Same shape as the menu branch, except that the words are tagged Component.
                ObjectRepositoryParserContainer container = this.objectRepository.GetComponent(pageName);
                
                if (this.objectRepository.ContainsNative(container.BaseClass))
                    actionword.AddRange(GetGlobalActionWords(container, methodName));
                
                foreach (ObjectRepositoryParserMethod method in container.listOfMethods)
                {
                    if (IsFilterMatched(method, methodName))
                        actionword.Add(CreateActionword(container, method, (int)ActionwordTypeIds.Component));
                }
            }
            else if (this.objectRepository.ContainsPage(pageName))
            {
                ObjectRepositoryParserContainer container = this.objectRepository.GetPage(pageName);
                
                if (this.objectRepository.ContainsNative(container.BaseClass))
                    actionword.AddRange(GetGlobalActionWords(container, methodName));
                
                foreach (ObjectRepositoryParserMethod method in container.listOfMethods)
                {
                    if (IsFilterMatched(method, methodName))
                        actionword.Add(CreateActionword(container, method, (int)ActionwordTypeIds.Page));
                }
                
                // For pages, every validation assertion passing the filter is appended after the
                // page's own methods.
                foreach (ObjectRepositoryParserContainer validator in this.objectRepositoryValidation.listOfPages)
                {
                    foreach (ObjectRepositoryParserMethod method in validator.listOfMethods)
                    {
                        if (IsFilterMatched(method, methodName))
                            actionword.Add(CreateActionword(validator, method, (int)ActionwordTypeIds.Validation));
                    }
                }
            }
            else if (pageName == "ValidationPage")
            {
                // Reached only when no menu, component or page is itself named "ValidationPage".
                // In that case just the assertions are listed.
                foreach (ObjectRepositoryParserContainer validator in this.objectRepositoryValidation.listOfPages)
                {
                    foreach (ObjectRepositoryParserMethod method in validator.listOfMethods)
                    {
                        if (IsFilterMatched(method, methodName))
                            actionword.Add(CreateActionword(validator, method, (int)ActionwordTypeIds.Validation));
                    }
                }
            }
            
            return actionword;
        }

        /// <summary>
        /// Precondition: the caller has checked ContainsNative for the container's base class. The
        /// words are tagged Global and carry the native's name as their page, not the calling
        /// container's name.
        /// </summary>
        private List<ScriptBuilderConfigurationActionword> GetGlobalActionWords(ObjectRepositoryParserContainer container, string methodName)
        {
            List<ScriptBuilderConfigurationActionword> actionword = new List<ScriptBuilderConfigurationActionword>();

            ObjectRepositoryParserContainer nativeContainer = this.objectRepository.GetNative(container.BaseClass);
            
            foreach (ObjectRepositoryParserMethod method in nativeContainer.listOfMethods)
            {
                if (IsFilterMatched(method, methodName))
                    actionword.Add(CreateActionword(nativeContainer, method, (int)ActionwordTypeIds.Global));
            }
            
            return actionword;
        }

        /// <summary>
        /// Login and Global steps are looked up among the natives, the others among the menus,
        /// components, pages or validations. Throws when pageName matches but methodName does not,
        /// and on duplicate parameter names.
        /// </summary>
        public Dictionary<string, string> GetListOfMethodArguments(int methodTypeId, string pageName, string methodName)
        {
            // Keys are parameter names and values are type strings. An unknown page name or type
            // id gives an empty dictionary. methodName must be the bare method name, not the
            // "Name(types)" form built by CreateActionword, or First throws. With overloads, the
            // first method of that name supplies the parameters.
            Dictionary<string, string> properties = new Dictionary<string, string>();
            
            switch (methodTypeId)
            {
                case (int)ActionwordTypeIds.Page:
                    
                    // Page names are matched exactly and case-sensitively here, unlike the loose
                    // substring filter used when listing action words.
                    if (this.objectRepository.listOfPages.Any(p => p.Name == pageName))
                    {
                        ObjectRepositoryParserMethod method = this.objectRepository.listOfPages.First(p => p.Name == pageName).listOfMethods.First(m => m.Name == methodName);

                        foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                            properties.Add(parameter.Name, parameter.Type);
                    }
                    
                    break;
                
                // Login and Global words both come from natives, so they share one lookup.
                case (int)ActionwordTypeIds.Login:
                case (int)ActionwordTypeIds.Global:

                    if (this.objectRepository.listOfNatives.Any(n => n.Name == pageName))
                    {
                        ObjectRepositoryParserMethod method = this.objectRepository.listOfNatives.First(n => n.Name == pageName).listOfMethods.First(m => m.Name == methodName);

                        foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                            properties.Add(parameter.Name, parameter.Type);
                    }

                    break;

                case (int)ActionwordTypeIds.Menu:

                    if (this.objectRepository.listOfMenus.Any(m => m.Name == pageName))
                    {
                        ObjectRepositoryParserMethod method = this.objectRepository.listOfMenus.First(m => m.Name == pageName).listOfMethods.First(m => m.Name == methodName);

                        foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                            properties.Add(parameter.Name, parameter.Type);
                    }

                    break;

                case (int)ActionwordTypeIds.Component:
                    
                    if (this.objectRepository.listOfComponents.Any(c => c.Name == pageName))
                    {
                        ObjectRepositoryParserMethod method = this.objectRepository.listOfComponents.First(c => c.Name == pageName).listOfMethods.First(m => m.Name == methodName);

                        foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                            properties.Add(parameter.Name, parameter.Type);
                    }
                    
                    break;
                
                case (int)ActionwordTypeIds.Validation:
                    
                    // Searches only the in-memory validation container, whose page name is
                    // "ValidationPage".
                    if (this.objectRepositoryValidation.listOfPages.Any(p => p.Name == pageName))
                    {
                        ObjectRepositoryParserMethod method = this.objectRepositoryValidation.listOfPages.First(p => p.Name == pageName).listOfMethods.First(m => m.Name == methodName);

                        foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                            properties.Add(parameter.Name, parameter.Type);
                    }
                    
                    break;

            }

            return properties;
        }
        
        /// <summary>
        /// Checks run in order: omitted methods fail, then methods with a null or empty return
        /// value fail, then an empty filter accepts everything. Otherwise the filter is split on
        /// whitespace and every word must appear, case-insensitively, inside the method name.
        /// </summary>
        internal bool IsFilterMatched(ObjectRepositoryParserMethod method, string methodName)
        {
            if (IsMethodOmitted(method))
                return false;

            if (string.IsNullOrEmpty(method.ReturnValue))
                return false;
            
            if (string.IsNullOrEmpty(methodName))
                return true;
            
            bool result = false;
            
            if (!string.IsNullOrEmpty(methodName))
            {
                // Split() with no arguments splits on whitespace and keeps empty entries, so "a
                // b" yields "a", "", "b". An empty entry is contained in any name and always
                // counts as a match.
                List<string> methods = methodName.Split().ToList();

                int matchCount = 0;
                
                foreach (string item in methods)
                {
                    if (method.Name.ToLower().Contains(item.ToLower()))
                        matchCount++;
                }

                // All words must match. For example, "click save" matches "ClickSaveButton" (2 of
                // 2) but not "ClickCancel" (1 of 2).
                if (matchCount == methods.Count())
                    result = true;
            }

            return result;
        }
        
        /// <summary>
        /// Excludes constructors and any name starting with "FillForm" or "IsPresent". The prefix
        /// checks are case-sensitive.
        /// </summary>
        internal bool IsMethodOmitted(ObjectRepositoryParserMethod method)
        {
            if (method.Constructor)
                return true;
            if (method.Name.StartsWith("FillForm"))
                return true;
            if (method.Name.StartsWith("IsPresent"))
                return true;
            
            return false;
        }
        
        /// <summary>
        /// Builds the display name from the method name plus its comma-separated parameter types.
        /// For example, Login with two string parameters becomes "Login(string, string)", and a
        /// method without parameters becomes "Login()".
        /// </summary>
        internal ScriptBuilderConfigurationActionword CreateActionword(ObjectRepositoryParserContainer page, ObjectRepositoryParserMethod method, int methodTypeId)
        {
            List<string> parameters = new List<string>();

            foreach (ObjectRepositoryParserMethodParameter parameter in method.listOfParameters)
                parameters.Add(parameter.Type);

            string modifiedName = method.Name + "(" + String.Join(", ", parameters.ToArray()) + ")";
            
            return new ScriptBuilderConfigurationActionword
            {
                Type = methodTypeId,
                Page = page.Name,
                Name = modifiedName,
                ReturnValue = method.ReturnValue
            };
        }
        
        /// <summary>
        /// Adds one new container per call. LoadObjectRepositoryFiles clears the list first.
        /// Calling this directly without that clear would add a second "ValidationPage", and every
        /// assertion would then be listed twice.
        /// </summary>
        internal void LoadObjectRepositoryPostProcess()
        {
            string pageName = "ValidationPage";
            ObjectRepositoryParserContainer page = new ObjectRepositoryParserContainer();
            page.Name = pageName;
            // BaseClass is the page's own name. No native is looked up for it, because the
            // validation branches never call GetGlobalActionWords.
            page.BaseClass = pageName;

            ObjectRepositoryParserMethod assertEqualToMethod = new ObjectRepositoryParserMethod();
            assertEqualToMethod.Name = "AssertEqualTo";
            // A non-empty ReturnValue is required, or IsFilterMatched would drop the assertion.
            assertEqualToMethod.ReturnValue = pageName;
            assertEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Expected", Type = "string" });
            assertEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Actual", Type = "string" });
            assertEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Description", Type = "string" });
            page.listOfMethods.Add(assertEqualToMethod);
            
            ObjectRepositoryParserMethod assertNotEqualToMethod = new ObjectRepositoryParserMethod();
            assertNotEqualToMethod.Name = "AssertNotEqualTo";
            assertNotEqualToMethod.ReturnValue = pageName;
            assertNotEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Expected", Type = "string" });
            assertNotEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Actual", Type = "string" });
            assertNotEqualToMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Description", Type = "string" });
            page.listOfMethods.Add(assertNotEqualToMethod);
            
            ObjectRepositoryParserMethod assertTrueMethod = new ObjectRepositoryParserMethod();
            assertTrueMethod.Name = "AssertTrue";
            assertTrueMethod.ReturnValue = pageName;
            // AssertTrue and AssertFalse take one bool plus a description, while the equality
            // assertions take two strings.
            assertTrueMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Actual", Type = "bool" });
            assertTrueMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Description", Type = "string" });
            page.listOfMethods.Add(assertTrueMethod);
            
            ObjectRepositoryParserMethod assertFalseMethod = new ObjectRepositoryParserMethod();
            assertFalseMethod.Name = "AssertFalse";
            assertFalseMethod.ReturnValue = pageName;
            assertFalseMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Actual", Type = "bool" });
            assertFalseMethod.listOfParameters.Add(new ObjectRepositoryParserMethodParameter { Name = "Description", Type = "string" });
            page.listOfMethods.Add(assertFalseMethod);
            
            this.objectRepositoryValidation.listOfPages.Add(page);
        }
    }
}
