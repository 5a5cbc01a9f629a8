/*
 * Turns an object-repository container definition (a page, menu or component and its controls)
 * into the lines of a C# source file for a Selenium-style page object.
 * GenerateContainerPageCodeLines is the entry point: it writes usings, namespace and class
 * headers, then appends one section after another, each built by its own helper as a fresh list of
 * strings. Sections with nothing to generate either return an empty list or build a full region
 * and then clear it. Every member is static and returns a new list, so calls share no state and
 * can run in any order. The controls' property names, prefix plus name, must match between the
 * field declarations and every generated method that uses them.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.CodeGenerator
{
    internal class GenericCodeGeneratorContainers
    {
        /// <summary>
        /// Builds the whole generated file in a fixed order: usings, then namespace and class
        /// openings, the logger field, then fields, constructor, menu, control, optional FillForm,
        /// navigation and record sections, and finally two closing braces.
        /// </summary>
        internal static List<string> GenerateContainerPageCodeLines(CodeGeneratorConfiguration configuration, ObjectRepositoryContainer definition)
        {
            // Both arguments are checked up front with ArgumentException, so a null never reaches
            // the helpers below, which dereference them without checks.
            if (configuration == null)
                throw new ArgumentException(string.Format("Argument configuration must have a value..."));

            if (definition == null)
                throw new ArgumentException(string.Format("Argument definition must have a value..."));

            // Generate initial page for object interface.
            var codeLines = new List<string>();
            // The using lines must come before the namespace line to form a valid C# file.
            codeLines.AddRange(GenerateContainerUsings(configuration));
            codeLines.Add(string.Format("namespace {0}", configuration.NameSpaceRepository));
            codeLines.Add(string.Format("{{"));
            // The class is partial, and its base class depends on the container's runtime type;
            // GetContainerBaseClass picks it.
            codeLines.Add(string.Format("public partial class {0} : {1}", definition.Name, GetContainerBaseClass(definition)));
            codeLines.Add(string.Format("{{"));
            // Generated methods call logger.Action, logger.ActionFormat and logger.Comment, so
            // each generated class needs this static logger field.
            codeLines.Add(string.Format("static ILogger logger = LoggerFactory.Create(typeof({0}));", definition.Name));

            // Generate Controls
            codeLines.AddRange(GenerateContainerFields(definition));

            // Generate Constructors
            codeLines.AddRange(GenerateContainerConstructor(definition));

            // Generate Menu Methods for Menus only
            codeLines.AddRange(GenerateContainerMenuMethods(definition));

            // Generate Control Methods
            codeLines.AddRange(GenerateControlMethods(definition));

            // Generate FillForm Methods
            if (configuration.IncludeFillForms)
                codeLines.AddRange(GenerateFillFormMethods(definition));

            // Generate Navigation Methods
            codeLines.AddRange(GenerateNavigationMethods(definition));

            // Generate Record Methods
            codeLines.AddRange(GenerateRecordMethods(definition));

            // End of class
            codeLines.Add(string.Format("}}"));
            // The first closing brace ends the class and this one ends the namespace, matching the
            // two opening braces written above.
            codeLines.Add(string.Format("}}"));

            // Finish
            return codeLines;
        }

        /// <summary>
        /// Declares one protected control property per control, wrapped in a Fields region; a
        /// container with no controls yields an empty list and no region.
        /// </summary>
        internal static List<string> GenerateContainerFields(ObjectRepositoryContainer definition)
        {
            // Make sure the container has controls.
            var codeLines = new List<string>();
            if (definition.ListOfControls.Count > 0)
            {
                codeLines.Add(string.Format(""));
                codeLines.AddRange(GenerateRegionHeader("Fields"));
                codeLines.Add(string.Format(""));

                // Iterate through all container controls.
                foreach (ObjectRepositoryControl control in definition.ListOfControls)
                {
                    // GenerateControlCodeLines throws on a control missing its type, name, prefix
                    // or locator, so one incomplete control aborts the whole file.
                    codeLines.AddRange(GenerateControlCodeLines(control));
                }

                // Close the code region.
                codeLines.Add(string.Format(""));
                codeLines.AddRange(GenerateRegionFooter());
            }
            return codeLines;
        }

        /// <summary>
        /// Always emits a Constructors region with one constructor taking an IWebDriver; only page
        /// definitions also pass a PageIdentifier to the base constructor.
        /// </summary>
        internal static List<string> GenerateContainerConstructor(ObjectRepositoryContainer definition)
        {
            var codeLines = new List<string>();

            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionHeader("Constructors"));
            codeLines.Add(string.Format(""));

            // Check to see if this is a page object type.
            // If a page object, then generate a recognition object
            // for the page object type.
            if (definition is ObjectRepositoryPage)
            {
                // The identifier expression is built from the definition's title, location and
                // locator values and placed inline in the base call.
                string pageIdentifier = GeneratePageIdentifierConstructor(definition);
                codeLines.Add(string.Format("public {0}(IWebDriver driver)", definition.Name));
                codeLines.Add(string.Format(": base(driver, {0}) {{ }}", pageIdentifier));
            }
            else
            {
                // Menus and components call the one-argument base constructor.
                codeLines.Add(string.Format("public {0}(IWebDriver driver)", definition.Name));
                codeLines.Add(string.Format(": base(driver) {{ }}"));
            }

            // End of methods.
            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionFooter());

            return codeLines;
        }

        /// <summary>
        /// Only menu definitions get this region; for any other container type the list stays
        /// empty. A menu with no menu methods still gets an empty region header and footer.
        /// </summary>
        internal static List<string> GenerateContainerMenuMethods(ObjectRepositoryContainer definition)
        {
            // Make sure the container is a menu.
            var codeLines = new List<string>();
            if (definition is ObjectRepositoryMenu)
            {
                codeLines.Add(string.Format(""));
                codeLines.AddRange(GenerateRegionHeader("Menu Methods"));
                codeLines.Add(string.Format(""));

                // Iterate through all menu methods.
                foreach (ObjectRepositoryMenuMethod method in (definition as ObjectRepositoryMenu).ListOfMenuMethods)
                {
                    // Menu methods without a Target produce no lines, so only targeted entries add
                    // methods.
                    codeLines.AddRange(GenerateMenuMethodCodeLines(method));
                }

                // Close the code region.
                codeLines.AddRange(GenerateRegionFooter());
            }
            return codeLines;
        }

        /// <summary>
        /// Returns a constructor expression as source text, not an object. For example, title
        /// "Home", empty location and locator By.Id("x") give new PageIdentifier("Home", null,
        /// By.Id("x")).
        /// </summary>
        internal static string GeneratePageIdentifierConstructor(ObjectRepositoryContainer definition)
        {
            // Object returned is of type: "PageIdentifer"
            // With values of title, location and locator
            // resulting in the following object constructor syntax:
            // new PageIdentifer(title, location, locator)
            var createFormat = "new {0}({1}, {2}, {3})";
            var type = "PageIdentifier";
            
            // Values
            string title = string.IsNullOrEmpty(definition.IdentifierTitle) ? null : definition.IdentifierTitle;
            // Empty strings are mapped to null here so that the step below treats empty and
            // missing values the same way.
            string location = string.IsNullOrEmpty(definition.IdentifierLocation) ? null : definition.IdentifierLocation;
            string locator = string.IsNullOrEmpty(definition.IdentifierLocator) ? null : definition.IdentifierLocator;
                                    
            // Create constructor values
            title = string.IsNullOrEmpty(title) ? "null" : "\"" + title + "\"";

            // Title and location become quoted string literals, and a missing value becomes the
            // literal null.
            location = string.IsNullOrEmpty(location) ? "null" : "\"" + location + "\"";

            // The locator is not quoted because it is already a C# expression, such as the
            // By.XPath(...) text built by the command overload at the end.
            locator = string.IsNullOrEmpty(locator) ? "null" : locator;

            // Create line of code.
            return string.Format(createFormat, type, title, location, locator);
        }

        /// <summary>
        /// Checks menu first, then component, then page; a definition matching none of these yields
        /// null.
        /// </summary>
        internal static string GetContainerBaseClass(ObjectRepositoryContainer definition)
        {
            if (definition is ObjectRepositoryMenu) return "BaseMenu";
            if (definition is ObjectRepositoryComponent) return "BaseComponent";
            if (definition is ObjectRepositoryPage) return "BasePage";
            return null;
        }

        /// <summary>
        /// Throws when Name or Path is empty, even when the method would then produce nothing for a
        /// missing Target.
        /// </summary>
        internal static List<string> GenerateMenuMethodCodeLines(ObjectRepositoryMenuMethod definition)
        {
            // Validate method names are not missing.
            if (string.IsNullOrEmpty(definition.Name) || string.IsNullOrEmpty(definition.Path))
                throw new ArgumentException(string.Format("Properties must have a value..."));
            
            var codeLines = new List<string>();
            
            // With Target "SettingsPage", Name "Settings" and Path "File/Settings", this emits
            // public SettingsPage ActivateSettings(), which calls
            // ActivateMenuByPath("File/Settings") and returns new SettingsPage(Driver).
            if (!string.IsNullOrEmpty(definition.Target))
            {
                codeLines.Add("// Path: " + definition.Path);
                // Path and, when present, Location are written as plain comments above the
                // generated method.
                if (definition.Location != null) codeLines.Add("// Location: " + definition.Location);

                codeLines.Add(string.Format("public {0} Activate{1}()", definition.Target, definition.Name));
                codeLines.Add(string.Format("{{"));
                // GenerateLoggerAction only prefixes the text, so string.Format fills {0} after
                // the prefix is joined, giving logger.Action("ActivateSettings()");.
                codeLines.Add(string.Format(GenerateLoggerAction("(\"Activate{0}()\");"), definition.Name));
                codeLines.Add(string.Format(GenerateLoggerComment("(\"Navigating to {0}\");"), definition.Target));

                codeLines.Add(string.Format(""));
                // The path is inserted between quotes without escaping.
                codeLines.Add(string.Format("ActivateMenuByPath(\"{0}\");", definition.Path));
                codeLines.Add(string.Format(""));
                codeLines.Add(string.Format("return new {0}(Driver);", definition.Target));
                codeLines.Add(string.Format("}}"));
                codeLines.Add(string.Format(""));
            }
            return codeLines;
        }
        
        /// <summary>
        /// A fixed set of usings plus the configured repository namespace, followed by a blank
        /// line.
        /// </summary>
        internal static List<string> GenerateContainerUsings(CodeGeneratorConfiguration configuration)
        {
            var codeLines = new List<string>();
            codeLines.Add(string.Format("using OpenQA.Selenium;"));
            codeLines.Add(string.Format("using Renroria.Logger;"));
            codeLines.Add(string.Format("using System;"));
            codeLines.Add(string.Format("using Renroria.Web.Controls;"));
            codeLines.Add(string.Format("using {0};", configuration.NameSpaceRepository));
            codeLines.Add(string.Format(""));
            return codeLines;
        }
                
        /// <summary>
        /// Groups IsPresent methods, getters and setters into one region. Each part ends with its
        /// own blank line when it is not empty, and a container without controls gets nothing.
        /// </summary>
        internal static List<string> GenerateControlMethods(ObjectRepositoryContainer definition)
        {
            var codeLines = new List<string>();
            // Skip this section if there are no container controls to build methods for.
            if (definition.ListOfControls.Count <= 0)
                return codeLines;
            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionHeader("Control Methods"));
            codeLines.Add(string.Format(""));
            // The order here fixes where the methods appear in the generated class: presence
            // checks, then getters, then setters.
            codeLines.AddRange(GenerateIsPresentMethods(definition));
            codeLines.AddRange(GeneratePropertyGetterMethods(definition));
            codeLines.AddRange(GeneratePropertySetterMethods(definition));
            codeLines.AddRange(GenerateRegionFooter());
            return codeLines;
        }

        /// <summary>
        /// Writes one single-line IsPresent method per control. The method name comes from
        /// GetControlName, while the property reference uses prefix plus control.Name, matching the
        /// declaration in GenerateControlCodeLines. The format string is joined with the logger
        /// text before string.Format runs, so {0}, {1} and {2} inside the logger part are filled
        /// too, and {{ and }} become literal braces.
        /// </summary>
        internal static List<string> GenerateIsPresentMethods(ObjectRepositoryContainer definition)
        {
            // Skip this section if there are no container controls to build methods for.
            var codeLines = new List<string>();
            if (definition.ListOfControls.Count <= 0)
                return codeLines;

            // Iterate through all container controls.
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                // Create method name.
                string controlName = GeneratorUtilities.GetControlName(control);

                // Get control prefix
                string prefix = GeneratorUtilities.GetDefaultControlPrefix(control);

                // IsPresent
                codeLines.Add(string.Format("public bool IsPresent{0}() {{ "
                    + GenerateLoggerAction("(\"IsPresent{0}()\"); return {1}{2}.IsPresent; }}"
                        ), controlName, prefix, control.Name));
            }

            // Add blank line
            if (codeLines.Count > 0)
                codeLines.Add(string.Format(""));
            
            return codeLines;
        }

        /// <summary>
        /// Emits getters only for controls that are fill-form or label types, so other controls get
        /// no Get method. Throws when the container has no Name.
        /// </summary>
        internal static List<string> GeneratePropertyGetterMethods(ObjectRepositoryContainer definition)
        {
            // Name is required value.
            if (definition.Name == null)
                throw new ArgumentException(string.Format("Properties must have a value..."));

            // Generate getter methods for each control.
            var codeLines = new List<string>();
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                // These two checks must stay in step with the condition inside
                // GeneratePropertyGetterMethod; with this filter that condition always holds.
                if (GeneratorUtilities.IsFillFormObject(control.Type)
                    || GeneratorUtilities.IsLabelObject(control.Type))
                    codeLines.AddRange(GeneratePropertyGetterMethod(definition, control));
            }

            // Add blank line
            if (codeLines.Count > 0)
                codeLines.Add(string.Format(""));
            
            return codeLines;
        }

        /// <summary>
        /// Emits setters only for fill-form controls. The generated FillForm method calls exactly
        /// these setters, so both places must use the same IsFillFormObject filter.
        /// </summary>
        internal static List<string> GeneratePropertySetterMethods(ObjectRepositoryContainer definition)
        {
            // Name is required value.
            if (definition.Name == null)
                throw new ArgumentException(string.Format("Properties must have a value..."));

            // Generate setter methods for controls.
            var codeLines = new List<string>();
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                // Each setter returns a new instance of the container class, so generated setters
                // can be chained.
                if (GeneratorUtilities.IsFillFormObject(control.Type))
                    codeLines.AddRange(GeneratePropertySetterMethod(definition, control));
            }

            // Add blank line
            if (codeLines.Count > 0)
                codeLines.Add(string.Format(""));
            
            return codeLines;
        }

        /// <summary>
        /// Builds a FillForm method that takes a model named after the container plus "Model", for
        /// example LoginPageModel for LoginPage. The whole region is built first and then cleared
        /// when no control is a fill-form type, so such a container yields an empty list.
        /// </summary>
        internal static List<string> GenerateFillFormMethods(ObjectRepositoryContainer definition)
        {
            // Name is required value.
            if (definition.Name == null)
                throw new ArgumentException(string.Format("Properties must have a value..."));

            // Generate auto FillForm for page.
            var codeLines = new List<string>();
            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionHeader("FillForm Methods"));
            codeLines.Add(string.Format(""));

            codeLines.AddRange(GenerateSummary("Fills model specific data values into current page object."));
            // The model type must expose a property for each fill-form control, named exactly like
            // the control, because each generated line reads data.<Name>.
            codeLines.Add(string.Format("public {0} FillForm({1} data)", definition.Name, definition.Name + "Model"));
            codeLines.Add(string.Format("{{"));
            codeLines.Add(string.Format(GenerateLoggerActionFormat("(\"FillForm( data )\");"), definition.Name));
            codeLines.Add(string.Format(GenerateLoggerComment("(\"Processing FillForm Method\");"), definition.Name));

            codeLines.Add(string.Format(""));

            // Generate property fill form options.
            var hasFillForms = false;
            // hasFillForms records whether at least one line was added; the block is kept only
            // when it is true.
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                if (GeneratorUtilities.IsFillFormObject(control.Type))
                {
                    hasFillForms = true;
                    // Each line calls the matching Set method produced by
                    // GeneratePropertySetterMethods.
                    codeLines.AddRange(GenerateFillFormProperty(control));
                }
            }

            // Generate close function
            codeLines.Add(string.Format(""));
            codeLines.Add(string.Format("return new {0}(Driver);", definition.Name));

            // End FillForm method.
            codeLines.Add(string.Format("}}"));
            codeLines.Add(string.Format(""));

            // End of methods.
            codeLines.AddRange(GenerateRegionFooter());

            // Discard FillForm object if it contains no instances of FillForm.
            if (!hasFillForms)
                codeLines.Clear();

            return codeLines;
        }

        /// <summary>
        /// Writes one Activate method per navigation-type control. A blank line goes only between
        /// methods, not before the first, and the region is discarded when no control qualifies.
        /// </summary>
        internal static List<string> GenerateNavigationMethods(ObjectRepositoryContainer definition)
        {
            // Generate navigation methods
            var codeLines = new List<string>();
            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionHeader("Navigation Methods"));
            codeLines.Add(string.Format(""));

            var hasMethod = false;
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                // A control without a target gets a method too: a link returns its own page, and
                // any other control a defaulted PageObject.
                if (GeneratorUtilities.IsNavigationObject(control.Type))
                {
                    // hasMethod is read before it is set, so the separator is skipped for the
                    // first method.
                    if (hasMethod) codeLines.Add(string.Format(""));
                    hasMethod = true;
                    codeLines.AddRange(GenerateNavigationMethod(definition, control));
                }
            }

            // End of methods.
            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionFooter());

            // Clearing here removes the header and footer already written, leaving an empty list.
            if (!hasMethod) codeLines.Clear();

            return codeLines;
        }

        /// <summary>
        /// For each record-type control that has a Target, emits ContainsRecord, ActivateRecord and
        /// GetRecordText methods, separated by blank lines. Controls without a Target are skipped,
        /// and the list is cleared when no control qualified.
        /// </summary>
        internal static List<string> GenerateRecordMethods(ObjectRepositoryContainer definition)
        {
            var codeLines = new List<string>();

            if (definition.ListOfControls.Count == 0) codeLines.Add(string.Format(""));

            codeLines.Add(string.Format(""));
            codeLines.AddRange(GenerateRegionHeader("Record Methods"));
            codeLines.Add(string.Format(""));

            var hasMethod = false;
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                // Both checks are needed: a record control without a Target would make
                // GenerateActivateRecordMethod return nothing, leaving only part of the method
                // set.
                if (!string.IsNullOrEmpty(control.Target) && GeneratorUtilities.IsRecordObject(control.Type))
                {
                    hasMethod = true;
                    // The three methods are appended in this order for every qualifying control.
                    codeLines.AddRange(GenerateContainsRecordMethod(control));
                    
                    codeLines.Add(string.Format(""));
                    codeLines.AddRange(GenerateActivateRecordMethod(definition, control));
                    
                    codeLines.Add(string.Format(""));
                    codeLines.AddRange(GenerateGetRecordTextMethod(control));
                    
                    codeLines.Add(string.Format(""));
                }
            }

            // End of methods.
            codeLines.AddRange(GenerateRegionFooter());

            // Discard RecordMethods object if it contains no instances of RecordMethods.
            if (!hasMethod)
                codeLines.Clear();

            return codeLines;
        }

        /// <summary>
        /// Returns one single-line getter whose return type is string, or bool for boolean
        /// controls. The value is logged as a comment, and the control's Value is returned.
        /// </summary>
        internal static List<string> GeneratePropertyGetterMethod(ObjectRepositoryContainer definition, ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            // Get/Set values are defaulted to string
            // Types are customized for boolean
            string className = "string";
            // The getter uses plain bool, while the setter uses bool? so that FillForm's null
            // check can skip unset values.
            if (GeneratorUtilities.IsBooleanObject(control.Type))
                        className = "bool";

            var controlName = control.Name;
            // The alias must equal the property name declared in GenerateControlCodeLines, which
            // is prefix plus name.
            var controlAlias = GeneratorUtilities.GetDefaultControlPrefix(control) + controlName;

            // Build getter methods
            var loggerAction = GenerateLoggerAction(string.Format("(\"Get{0}()\");", controlName));
            // When this condition is false, the getter logs only the action and not the value.
            if (GeneratorUtilities.IsFillFormObject(control.Type) || GeneratorUtilities.IsLabelObject(control.Type))
                loggerAction += " " + GenerateLoggerComment(string.Format("({0}.Value.ToString());", controlAlias));

            // For a string control named User, the result looks like public string GetUser() {
            // logger.Action("GetUser()"); logger.Comment(<alias>.Value.ToString()); return
            // <alias>.Value; }.
            codeLines.Add(string.Format("public {0} Get{1}() {{ {2} return {3}.Value; }}", className, controlName, loggerAction, controlAlias));

            return codeLines;
        }
        
        /// <summary>
        /// Returns one single-line setter that logs the call, enters the value into the control and
        /// returns a new instance of the container.
        /// </summary>
        internal static List<string> GeneratePropertySetterMethod(ObjectRepositoryContainer definition, ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            // Get/Set values are defaulted to string
            // Types are customized for boolean
            string className = "string";
            // A nullable bool lets a model leave a checkbox-like value unset; FillForm then skips
            // it through its != null test.
            if (GeneratorUtilities.IsBooleanObject(control.Type))
                className = "bool?";
            // {{0}} survives string.Format as {0}, so the generated logger.ActionFormat call gets
            // its own placeholder. For LoginPage and control User, the result is public LoginPage
            // SetUser(string value) { logger.ActionFormat("SetUser( {0} )", value);
            // <prefix>User.Enter(value); return new LoginPage(Driver); }.
            codeLines.Add(string.Format("public {0} Set{1}({2} value) {{ " 
                + GenerateLoggerActionFormat("(\"Set{1}( {{0}} )\", value); {3}{4}.Enter(value); return new {5}(Driver); }}"
                    ), definition.Name, control.Name, className, GeneratorUtilities.GetDefaultControlPrefix(control), control.Name, definition.Name));

            return codeLines;
        }

        /// <summary>
        /// Produces one guarded setter call per control, so model properties left null leave the
        /// control untouched.
        /// </summary>
        internal static List<string> GenerateFillFormProperty(ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            codeLines.Add(string.Format("if (data.{0} != null) Set{0}(data.{0});", control.Name));
            return codeLines;
        }

        /// <summary>
        /// Emits a documented ContainsRecord method that logs its arguments and passes header and
        /// value to the control's ContainsRecord.
        /// </summary>
        internal static List<string> GenerateContainsRecordMethod(ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            codeLines.AddRange(GenerateSummary("Determines if control contains specified value in current page object."));
            codeLines.Add(string.Format("public bool ContainsRecord{0}(string header, string value)", control.Name));
            codeLines.Add(string.Format("{{"));
            // The doubled braces become {0} and {1} in the generated text, which are placeholders
            // for logger.ActionFormat and not for this Format call.
            codeLines.Add(string.Format(GenerateLoggerActionFormat("(\"ContainsRecord{0}( {{0}}, {{1}} )\", header, value);"), control.Name));
            codeLines.Add(string.Format(""));
            codeLines.Add(string.Format("return {0}{1}.ContainsRecord(header, value);", GeneratorUtilities.GetDefaultControlPrefix(control), control.Name));
            codeLines.Add(string.Format("}}"));
            return codeLines;
        }

        /// <summary>
        /// Emits a method that activates a record and returns a new instance of the control's
        /// Target type. It returns an empty list when there is no Target, which also covers calls
        /// made outside GenerateRecordMethods.
        /// </summary>
        internal static List<string> GenerateActivateRecordMethod(ObjectRepositoryContainer definition, ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();

            // Return nothing if a target page isn't defined for a table.
            if (string.IsNullOrEmpty(control.Target))
                return codeLines;

            codeLines.AddRange(GenerateSummary("Activates table control and navigates to a new page object."));
            // valueColumn is optional in the generated signature and defaults to null.
            codeLines.Add(string.Format("public {0} ActivateRecord{1}(string header, string value, string valueColumn = null)", control.Target, control.Name));
            codeLines.Add(string.Format("{{"));
            codeLines.Add(string.Format(GenerateLoggerActionFormat("(\"ActivateRecord{0}( {{0}}, {{1}}, {{2}} )\", header, value, valueColumn);"), control.Name));
            codeLines.Add(string.Format(GenerateLoggerComment("(\"Navigating to {0}\");"), control.Target));

            codeLines.Add(string.Format(""));
            // The control action runs before the new target object is built, so the generated
            // object is created after navigation.
            codeLines.Add(string.Format("{0}{1}.ActivateRecord(header, value, valueColumn);", GeneratorUtilities.GetDefaultControlPrefix(control), control.Name));
            codeLines.Add(string.Format("return new {0}(Driver);", control.Target));

            codeLines.Add(string.Format("}}"));
            return codeLines;
        }

        /// <summary>
        /// Emits a documented GetRecordText method that logs and then returns the control's
        /// GetRecordText result for a key header, a value and a value header.
        /// </summary>
        internal static List<string> GenerateGetRecordTextMethod(ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            codeLines.AddRange(GenerateSummary("Returns the text of the specified record."));
            codeLines.Add(string.Format("public string GetRecordText{0}(string keyHeader, string value, string valueHeader)", control.Name));
            codeLines.Add(string.Format("{{"));
            codeLines.Add(string.Format(GenerateLoggerActionFormat("(\"GetRecordText{0}( {{0}}, {{1}}, {{2}} )\", keyHeader, value, valueHeader);"), control.Name));

            codeLines.Add(string.Format(""));
            codeLines.Add(string.Format("return {0}{1}.GetRecordText(keyHeader, value, valueHeader);", GeneratorUtilities.GetDefaultControlPrefix(control), control.Name));

            codeLines.Add(string.Format("}}"));
            return codeLines;
        }

        /// <summary>
        /// Chooses the return type in steps: PageObject by default, the container itself for a link
        /// control, and control.Target whenever one is set, which overrides the link choice. For a
        /// button Save with Target "HomePage" on LoginPage, the result returns new HomePage(Driver)
        /// after &lt;prefix&gt;Save.Click().
        /// </summary>
        internal static List<string> GenerateNavigationMethod(ObjectRepositoryContainer definition, ObjectRepositoryControl control)
        {
            var codeLines = new List<string>();
            var controlName = GeneratorUtilities.GetControlName(control);
            bool hasTarget = false;
            var target = "PageObject";

            // Check for a link
            if (GeneratorUtilities.IsLinkObject(control.Type))
            {
                // A link without a Target is treated as staying on the current page, so the method
                // returns a new instance of the container.
                hasTarget = true;
                target = definition.Name;
            }

            // Check for a target.
            if (!string.IsNullOrEmpty(control.Target))
            {
                // A non-empty Target wins over the link default because this check runs second.
                hasTarget = true;
                target = control.Target;
            }
            
            codeLines.Add(string.Format("/// <summary>"));
            codeLines.Add(string.Format("/// Activates control and navigates to a new page object."));
            if (!hasTarget)
                codeLines.Add(string.Format("/// Method has undefined return class and is defaulted."));
            codeLines.Add(string.Format("/// </summary>"));
            codeLines.Add(string.Format("public {0} Activate{1}()", target, controlName));
            codeLines.Add(string.Format("{{"));
            codeLines.Add(string.Format(GenerateLoggerAction("(\"Activate{0}()\");"), controlName));
            // The navigation comment is logged only when the method leaves for another class, not
            // when a link returns the current page.
            if (hasTarget && target != definition.Name)
                codeLines.Add(string.Format(GenerateLoggerComment("(\"Navigating to {0}\");"), target));
            
            codeLines.Add(string.Format(""));
            codeLines.Add(string.Format("{0}{1}.Click();", GeneratorUtilities.GetDefaultControlPrefix(control), control.Name));
            codeLines.Add(string.Format(""));
            // Without a target, the generated code builds PageObject with an all-null
            // PageIdentifier; with a target, it uses the target's one-argument constructor.
            if (!hasTarget)
                codeLines.Add(string.Format("return new {0}(Driver, new {1}(null, null, null));", target, "PageIdentifier"));
            else
                codeLines.Add(string.Format("return new {0}(Driver);", target));

            codeLines.Add(string.Format("}}"));
            return codeLines;
        }

        /// <summary>
        /// Returns a single #region line; the matching GenerateRegionFooter call must follow so the
        /// generated file keeps its regions balanced.
        /// </summary>
        internal static List<string> GenerateRegionHeader(string value)
        {
            var codeLines = new List<string>();
            codeLines.Add(string.Format("#region {0}", value));
            return codeLines;
        }

        /// <summary>
        /// Returns a single #endregion line that closes the most recent header.
        /// </summary>
        internal static List<string> GenerateRegionFooter()
        {
            var codeLines = new List<string>();
            codeLines.Add(string.Format("#endregion"));
            return codeLines;
        }

        /// <summary>
        /// Wraps one line of text in an XML doc summary, three lines in all.
        /// </summary>
        internal static List<string> GenerateSummary(string value)
        {
            var codeLines = new List<string>();
            codeLines.Add(string.Format("/// <summary>"));
            codeLines.Add(string.Format("/// {0}", value));
            codeLines.Add(string.Format("/// </summary>"));
            return codeLines;
        }

        /// <summary>
        /// Returns its input unchanged.
        /// </summary>
        internal static string GenerateLogger(string value)
        {
            return value;
        }
        
        /// <summary>
        /// Simple concatenation: the argument must supply the parentheses, the arguments and the
        /// trailing semicolon, for example ("X()"); becomes logger.Action("X()");.
        /// </summary>
        internal static string GenerateLoggerAction(string value)
        {
            return "logger.Action" + value;
        }

        /// <summary>
        /// Like GenerateLoggerAction, but the generated call is ActionFormat, so the argument text
        /// may carry {0}-style placeholders and values.
        /// </summary>
        internal static string GenerateLoggerActionFormat(string value)
        {
            return "logger.ActionFormat" + value;
        }

        /// <summary>
        /// Produces a logger.Comment call from the given argument text.
        /// </summary>
        internal static string GenerateLoggerComment(string value)
        {
            return "logger.Comment" + value;
        }

        /// <summary>
        /// Declares a control as a protected read-only property whose getter creates a new control
        /// object on every access. The prefix is computed first because an empty prefix is one of
        /// the validation failures.
        /// </summary>
        internal static List<string> GenerateControlCodeLines(ObjectRepositoryControl definition)
        {
            // Generate prefix for type.
            string prefix = GeneratorUtilities.GetDefaultControlPrefix(definition);

            // Ensure definition has requirements.
            if (string.IsNullOrEmpty(definition.Type) || string.IsNullOrEmpty(definition.Name)
                || string.IsNullOrEmpty(prefix) || string.IsNullOrEmpty(definition.Locator))
                throw new ArgumentException(string.Format("Properties must have a value..."));

            // Generate declaration.
            var codeLines = new List<string>();
                // With Type "TextBox", Name "User" and Locator By.Id("user"), the result is
                // protected TextBox <prefix>User { get { return new TextBox(Driver,
                // By.Id("user")); } }.
                codeLines.Add(string.Format("protected {0} {1}{2} {{ get {{ return new {0}(Driver, {3}); }} }}",
                    // Type             Prefix   Name       Locator
                    definition.Type, prefix, definition.Name, definition.Locator));
            return codeLines;
        }

        /// <summary>
        /// Adapts a configuration command into a control so that it goes through the same
        /// declaration code and the same validation.
        /// </summary>
        internal static List<string> GenerateControlCodeLines(CodeGeneratorConfigurationCommand command)
        {
            var ctrl = new ObjectRepositoryControl();
            ctrl.Name = command.Name;
            ctrl.Type = command.Type;
            // Double quotes in the XPath are escaped so the text stays inside the generated string
            // literal; //a[@id="x"] becomes By.XPath("//a[@id=\"x\"]").
            ctrl.Locator = string.Format("By.XPath(\"{0}\")", command.Locator.Replace("\"", "\\\""));
            return GenerateControlCodeLines(ctrl);
        }
                
    }
}
