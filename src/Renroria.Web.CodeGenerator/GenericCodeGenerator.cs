/*
 * Turns an object repository of menus, components, pages and their controls into C# source files
 * under the configured output path. Execute checks the configuration, can create the category
 * subfolders, then runs the saver for each enabled category. Most savers build an optional header
 * and a list of code lines from static generator methods, then pass both to SaveSourceCodeFile,
 * which formats the body and writes it. The repository and configuration given to the constructor
 * are shared by every method. The per-container savers write only into folders that already exist,
 * so those folders must be created, by GenerateDirectories or otherwise, before those savers run.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;

using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.CodeGenerator
{
    public class GenericCodeGenerator : ICodeGenerator
    {
        /// <summary>
        /// File names, without the .cs extension, of the shared base files that Execute writes
        /// straight into CodeGeneratorPath when IncludeNatives is set.
        /// </summary>
        public const string PageObjectName = "PageObject";
        public const string BaseMenuName = "BaseMenu";
        public const string BaseComponentName = "BaseComponent";
        public const string BasePageName = "BasePage";
        public const string BaseModelName = "BaseModel";
        public const string PageIdentifierName = "PageIdentifier";
        public const string SettingsFileName = "Settings";
        public const string LoginPageName = "LoginPage";

        /// <summary>
        /// Subfolder names under CodeGeneratorPath. GenerateDirectories creates them, and Execute
        /// builds each category's target directory from them with a backslash separator.
        /// </summary>
        public const string MenusFolder = "Menus";
        public const string ComponentsFolder = "Components";
        public const string PagesFolder = "Pages";
        public const string ModelsFolder = "Models";
        public const string ControlsFolder = "Controls";

        /// <summary>
        /// Source of every menu, component and page. The base page and login page generators also
        /// read it.
        /// </summary>
        protected GenericObjectRepository objectRepository;
        /// <summary>
        /// Holds the output path, the flags that choose which categories Execute writes, and
        /// whether existing files are replaced. The constructor stores both arguments without
        /// checking them.
        /// </summary>
        protected CodeGeneratorConfiguration configuration;

        public GenericCodeGenerator(GenericObjectRepository objectRepository, CodeGeneratorConfiguration configuration)
        {
            this.objectRepository = objectRepository;
            this.configuration = configuration;
        }

        public void Execute()
        {
            // Check configuration
            if (configuration == null)
            {
                // Checked first because every later step reads the configuration.
                throw new ArgumentException("Configuration must have a value...");
            }

            // Check code generator path
            if (String.IsNullOrEmpty(configuration.CodeGeneratorPath))
            {
                throw new ArgumentException("Configuration path must have a value...");
            }

            // Check project
            if (configuration.ProjectName == null)
            {
                // Only null is rejected here; an empty ProjectName passes this check.
                throw new ArgumentException("ProjectName must have a value - Preload may be needed...");
            }

            // Generate directories
            if (configuration.GenerateDirectories)
            {
                // Runs before any saver because the per-folder savers silently skip a category
                // whose folder is missing. With GenerateDirectories off, those folders must
                // already exist.
                GenerateDirectories();
            }

            // Natives
            if (configuration.IncludeNatives)
            {
                // The base files are written directly into CodeGeneratorPath with a backslash
                // join, e.g. a path C:\Out gives C:\Out\PageObject.cs.
                SavePageObjectFile(configuration.CodeGeneratorPath + "\\" + PageObjectName + ".cs");
                SaveBaseMenuPageFile(configuration.CodeGeneratorPath + "\\" + BaseMenuName + ".cs");
                SaveBaseComponentPageFile(configuration.CodeGeneratorPath + "\\" + BaseComponentName + ".cs");
                SaveBasePageFile(configuration.CodeGeneratorPath + "\\" + BasePageName + ".cs");
                SaveBaseModelFile(configuration.CodeGeneratorPath + "\\" + BaseModelName + ".cs");
                SaveSettingsFile(configuration.CodeGeneratorPath + "\\" + SettingsFileName + ".cs");
                SavePageIdentifierFile(configuration.CodeGeneratorPath + "\\" + PageIdentifierName + ".cs");
                SaveLoginPage(configuration.CodeGeneratorPath + "\\" + LoginPageName + ".cs");
            }

            // Menus
            if (configuration.IncludeMenus)
            {
                SaveMenusFiles(configuration.CodeGeneratorPath + "\\" + MenusFolder);
            }

            // Components
            if (configuration.IncludeComponents)
            {
                SaveComponentFiles(configuration.CodeGeneratorPath + "\\" + ComponentsFolder);
            }

            // Pages
            if (configuration.IncludePages)
            {
                SavePagesFiles(configuration.CodeGeneratorPath + "\\" + PagesFolder);
            }

            // PageModels
            if (configuration.IncludeModels && configuration.IncludeFillForms)
            {
                // Models need both IncludeModels and IncludeFillForms. GenerateDirectories applies
                // the same pair of flags to the Models folder.
                SaveModelsFiles(configuration.CodeGeneratorPath + "\\" + ModelsFolder);
            }

            // Controls
            if (configuration.IncludeControls)
            {
                SaveCustomControls(configuration.CodeGeneratorPath + "\\" + ControlsFolder);
            }
        }

        




        /// <summary>
        /// Integrated functionalities
        /// </summary>
        public void CreateExtensionClassFile(string fileName, string name)
        {
            // No header is passed, so IncludeHeaderComment has no effect on this file, and the
            // default overwrite argument leaves replacement to OverwriteExistingFiles.
            List<string> extension = GenericCodeGeneratorExtensions.GenerateExtensionClassFile(configuration, name);
            SaveSourceCodeFile(null, extension, fileName);
        }

        public void CreateExtensionClassMethod(string fileName, string name, string description, string parameters, bool loggers, string target = null)
        {
            // The file must exist first because the new method is generated from the file's
            // current lines.
            if (!File.Exists(fileName)) {throw new FileNotFoundException("Extension file was not found...\n" + fileName);}

            List<string> sourceCodeLines = new List<string>();
            // Loads the whole file into memory. The reader is disposed at the end of this block,
            // before the same file is written again below.
            using (StreamReader reader = new StreamReader(fileName))
            {
                string line = String.Empty;
                while ((line = reader.ReadLine()) != null)
                {
                    sourceCodeLines.Add(line);
                }
            }

            string file = Path.GetFileNameWithoutExtension(fileName);
            if (String.IsNullOrEmpty(target)) {target = file;}
            List<string> extension = GenericCodeGeneratorExtensions.GenerateExtensionClassMethod(sourceCodeLines, name, description, parameters, loggers, target);
            // The method is written into the file it was read from.
            SaveSourceCodeFile(null, extension, fileName, true);
        }




        /// <summary>
        /// Integrated Functionality
        /// </summary>
        internal void SavePageObjectFile(string filename)
        {
            // Each base file follows the same pattern: an optional header comment plus a generated
            // body, with OverwriteExistingFiles deciding whether an existing file is replaced.
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GeneratePageObjectCodeLines(configuration);
            
            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveBaseModelFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateBaseModelCodeLines(configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveBasePageFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            // The base page and login page generators also read the object repository. The other
            // base files are built from the configuration alone.
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateBasePageCodeLines(objectRepository, configuration);
            
            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveSettingsFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateSettingsCodeLines(configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SavePageIdentifierFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GeneratePageIdentifierCodeLines(configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveBaseMenuPageFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateBaseMenuPageCodeLines(configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveBaseComponentPageFile(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateBaseComponentPageCodeLines(configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        internal void SaveLoginPage(string filename)
        {
            List<string> listOfHeaders = GenerateSourceCodeHeader();
            List<string> listOfCode = GenericCodeGeneratorBasePages.GenerateLoginPageCodeLines(objectRepository, configuration);

            SaveSourceCodeFile(listOfHeaders, listOfCode, filename);
        }

        /// <summary>
        /// Writes one class per custom control type found in any menu, component or page. Nothing
        /// happens when the directory does not exist.
        /// </summary>
        internal void SaveCustomControls(string directory)
        {
            // Verify directory
            if (Directory.Exists(directory))
            {
                // Go through all menus, components and pages
                foreach (ObjectRepositoryContainer container in this.objectRepository.GetListOfMenus().Cast<ObjectRepositoryContainer>().Concat(this.objectRepository.GetListOfComponents()).Concat(this.objectRepository.GetListOfPages()))
                {
                    // Controls
                    foreach (ObjectRepositoryControl control in container.ListOfControls)
                    {
                        string customControlFileName = null;
                        // A null or empty result means the type is a standard control, which needs
                        // no file of its own.
                        string parentClass = FindCustomControlParentClass(control);
                        if (!String.IsNullOrEmpty(parentClass))
                        {
                            // The control type becomes the file name, e.g. a type ButtonLarge
                            // gives Controls\ButtonLarge.cs.
                            customControlFileName = directory + "\\" + control.Type + ".cs";
                            // Several containers can hold controls of the same type, and they all map
                            // to the same file. The first one found writes the file and later ones
                            // are skipped. An existing custom control file is never regenerated,
                            // whatever OverwriteExistingFiles says.
                            if (!File.Exists(customControlFileName))
                            {
                                List<string> sourceCodeLines = GenericCodeGeneratorCustomControls.GenerateCustomControlCodeLines(configuration, control, parentClass);
                                SaveSourceCodeFile(null, sourceCodeLines, customControlFileName);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Returns null when the type exactly equals a standard control name. Otherwise it returns
        /// the first standard name, in list order, that prefixes the type, or WebControl when none
        /// does. E.g. if the list held Button, the type Button gives null, ButtonLarge gives
        /// Button, and Grid gives WebControl. When two standard names both prefix the type, the
        /// earlier one in the list wins.
        /// </summary>
        internal string FindCustomControlParentClass(ObjectRepositoryControl control)
        {
            string parentClass = null;
            List<string> standards = GeneratorUtilities.GetListOfStandardControls();
            if (standards.Any(c => c == control.Type)) { return null; }
            parentClass = standards.FirstOrDefault(c => control.Type.StartsWith(c));            
            if (parentClass == null) { parentClass = "WebControl"; }
            return parentClass;
        }

        /// <summary>
        /// Integrated Functionalities
        /// </summary>
        /// HTML Object Repository Area
        internal void SaveMenusFiles(string directory)
        {
            // Delegates by name to the overload below, which looks the menu up again. That
            // overload can also be called on its own to regenerate a single menu.
            foreach (ObjectRepositoryMenu menu in objectRepository.GetListOfMenus())
            {
                SaveMenusFiles(directory, menu.Name);
            }
        }
        internal void SaveMenusFiles(string directory, string className)
        {
            if (Directory.Exists(directory))
            {
                // Single throws when no menu, or more than one menu, has this name, so two menus
                // with the same Name stop the whole run.
                ObjectRepositoryMenu menu = objectRepository.GetListOfMenus().Single(d => d.Name == className);
                // Single does not return null here. This check rejects a menu whose Name is null,
                // which can only be matched when className is null.
                if ((menu == null) || (menu.Name == null)) { throw new ArgumentException("Properties must have a value..."); }

                string menuFilename = directory + "\\" + menu.Name + ".cs";

                // Generate as container
                List<string> menuHeader = GenerateSourceCodeHeader();
                // Menus, components and pages all go through the same container generator; only
                // the folder and the repository list differ.
                List<string> menuCode = GenericCodeGeneratorContainers.GenerateContainerPageCodeLines(configuration, menu);

                SaveSourceCodeFile(menuHeader, menuCode, menuFilename);
            }
        }

        internal void SaveComponentFiles(string directory)
        {
            foreach (ObjectRepositoryComponent component in objectRepository.GetListOfComponents())
            {
                SaveComponentFiles(directory, component.Name);
            }
        }
        internal void SaveComponentFiles(string directory, string className)
        {
            if (Directory.Exists(directory))
            {
                // Same lookup rule as for menus: a missing or duplicated component name makes
                // Single throw.
                ObjectRepositoryComponent component = objectRepository.GetListOfComponents().Single(d => d.Name == className);
                if ((component == null) || (component.Name == null)) { throw new ArgumentException("Properties must have a value..."); }

                string componentFilename = directory + "\\" + component.Name + ".cs";

                // Generate as container
                List<string> componentHeader = GenerateSourceCodeHeader();
                List<string> componentCode = GenericCodeGeneratorContainers.GenerateContainerPageCodeLines(configuration, component);

                SaveSourceCodeFile(componentHeader, componentCode, componentFilename);
            }
        }

        internal void SavePagesFiles(string directory)
        {
            foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
            {
                SavePagesFiles(directory, page.Name);
            }
        }
        internal void SavePagesFiles(string directory, string className)
        {
            if (Directory.Exists(directory))
            {
                // A missing or duplicated page name makes Single throw before any page file is
                // written for this name.
                ObjectRepositoryPage page = objectRepository.GetListOfPages().Single(d => d.Name == className);
                if ((page == null) || page.Name == null) { throw new ArgumentException("Properties must have a value..."); }

                string pageFilename = directory + "\\" + page.Name + ".cs";

                // Generate as page
                List<string> pageHeader = GenerateSourceCodeHeader();
                List<string> pageCode = GenericCodeGeneratorContainers.GenerateContainerPageCodeLines(configuration, page);

                SaveSourceCodeFile(pageHeader, pageCode, pageFilename);
            }
        }

        internal void SaveModelsFiles(string directory)
        {
            // Models are written only for pages, never for menus or components.
            foreach (ObjectRepositoryPage page in objectRepository.GetListOfPages())
            {
                SaveModelsFiles(directory, page.Name);
            }
        }
        internal void SaveModelsFiles(string directory, string className)
        {
            if (Directory.Exists(directory))
            {
                ObjectRepositoryPage page = this.objectRepository.GetListOfPages().Single(d => d.Name == className);
                if ((page == null) || page.Name == null) { throw new ArgumentException("Properties must have a value..."); }

                // The model file takes the page name plus Model, e.g. a page Login gives
                // Models\LoginModel.cs.
                string pageFilename = directory + "\\" + page.Name + "Model.cs";

                List<string> pageHeader = GenerateSourceCodeHeader();
                // The model class comes from its own generator, not from the container generator
                // used for pages.
                List<string> pageCode = GenericCodeGeneratorModels.GenerateModelClass(configuration, page);

                SaveSourceCodeFile(pageHeader, pageCode, pageFilename);
            }
        }




        /// <summary>
        /// Integrated Functionalities
        /// </summary>
        internal void GenerateDirectories()
        {
            // A folder is made only when its category is enabled and has at least one entry, so an
            // empty category leaves no empty folder.
            if ((configuration.IncludeMenus) && (objectRepository.GetListOfMenus().Count > 0)) { GenerateDirectory(configuration.CodeGeneratorPath, MenusFolder); }
            if ((configuration.IncludeComponents) && (objectRepository.GetListOfComponents().Count > 0)) { GenerateDirectory(configuration.CodeGeneratorPath, ComponentsFolder); }
            if ((configuration.IncludePages) && (objectRepository.GetListOfPages().Count > 0)) { GenerateDirectory(configuration.CodeGeneratorPath, PagesFolder); }
            // The Models folder is made when both IncludeModels and IncludeFillForms are set and
            // the repository holds any menu, component or page.
            if ((configuration.IncludeModels) && ((objectRepository.GetListOfMenus().Count > 0) || (objectRepository.GetListOfComponents().Count > 0) || (objectRepository.GetListOfPages().Count > 0)) && (configuration.IncludeFillForms)) { GenerateDirectory(configuration.CodeGeneratorPath, ModelsFolder); }
            // Only whether the custom control count is above zero matters here; its exact value is
            // not used.
            if ((configuration.IncludeControls) && (GetNumberOfCustomControls() > 0)) { GenerateDirectory(configuration.CodeGeneratorPath, ControlsFolder); }

        }
        /// <summary>
        /// Adds up GetNumberOfCustomControlsInContainer over every menu, component and page.
        /// Nothing is deduplicated, so the same type in several containers counts once per
        /// occurrence.
        /// </summary>
        internal int GetNumberOfCustomControls()
        {
            // Initial value
            int numberOfCustomControls = 0;

            // Menus
            foreach (ObjectRepositoryMenu menu in objectRepository.GetListOfMenus())
            {
                numberOfCustomControls += GetNumberOfCustomControlsInContainer(menu);
            }

            // Components
            foreach (ObjectRepositoryComponent component in objectRepository.GetListOfComponents())
            {
                numberOfCustomControls += GetNumberOfCustomControlsInContainer(component);
            }

            // Pages
            foreach (ObjectRepositoryPage page in objectRepository.GetListOfPages())
            {
                numberOfCustomControls += GetNumberOfCustomControlsInContainer(page);
            }

            // Final value
            return numberOfCustomControls;
        }
        /// <summary>
        /// Counts controls whose type is not exactly a standard control name. Because of the
        /// per-standard loop, one control can add more than one.
        /// </summary>
        internal int GetNumberOfCustomControlsInContainer(ObjectRepositoryContainer container)
        {
            // Initial value
            int numberOfCustomControls = 0;

            // Get standard controls list from Generator Utilities
            List<string> standards = GeneratorUtilities.GetListOfStandardControls();
            
            // Iterate through check if control type is custom
            foreach (ObjectRepositoryControl control in container.ListOfControls)
            {
                foreach (string standard in standards)
                {
                    // Adds one for each standard name that is a strict prefix of the type, so a
                    // type equal to a standard name adds nothing here. E.g. with standards Text
                    // and TextBox, the type TextBoxWide adds 2 and TextBox adds 1.
                    if ((control.Type.StartsWith(standard)) && (control.Type.Length > standard.Length))
                    {
                        numberOfCustomControls++;
                    }
                }

                // A type that no standard name prefixes is custom too, on WebControl.
                if (!standards.Any(control.Type.StartsWith)) numberOfCustomControls++;
            }

            // Final value
            return numberOfCustomControls;
        }

        /// <summary>
        /// Creates path\directory when it is missing and leaves an existing folder untouched.
        /// CreateDirectory also creates any missing parent folders.
        /// </summary>
        internal void GenerateDirectory(string path, string directory)
        {
            if (!Directory.Exists(path + "\\" + directory))
            {
                Directory.CreateDirectory(path + "\\" + directory);
            }
        }

        /// <summary>
        /// Joins the optional header with the formatted body and writes them. When the body has no
        /// lines, nothing is written and no error is raised. The replace flag passed on is true
        /// when either the overwrite argument or OverwriteExistingFiles is true.
        /// </summary>
        internal void SaveSourceCodeFile(List<string> listOfHeaderLines, List<string> listOfCodeLines, string filename, bool overwrite = false)
        {
            // Save file
            if (listOfCodeLines.Count > 0)
            {
                // Create source code lines
                List<string> listOfInitialLines = new List<string>();

                // Add header
                if (listOfHeaderLines != null)
                {
                    // A null header adds nothing; custom control and extension files pass null.
                    listOfInitialLines.AddRange(listOfHeaderLines);
                }

                // Add body
                listOfInitialLines.AddRange(GeneratorUtilities.FormatCodeFile(listOfCodeLines));

                // Save file
                GeneratorUtilities.SaveListOfLinesAsFile(filename, listOfInitialLines, overwrite || configuration.OverwriteExistingFiles);
            }
        }

        /// <summary>
        /// Returns an empty list when IncludeHeaderComment is off, so callers can always pass the
        /// result on. Otherwise it holds three comment lines followed by a blank line that
        /// separates them from the body.
        /// </summary>
        internal List<string> GenerateSourceCodeHeader()
        {
            List<string> listOfHeaderLines = new List<string>();

            // Comments
            if (configuration.IncludeHeaderComment)
            {
                listOfHeaderLines.Add(String.Format("/// <summary>"));
                listOfHeaderLines.Add(String.Format("/// Automatically generated by Code Generator in FenleLia"));
                listOfHeaderLines.Add(String.Format("/// </summary>"));
                listOfHeaderLines.Add(String.Format(""));
            }

            // Final value
            return listOfHeaderLines;
        }
    }
}
