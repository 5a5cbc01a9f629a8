/*
 * Writes a tree of generated C# test source files from the pages, menus and components in an
 * object repository, guided by flags and paths in a configuration. Execute checks its inputs and
 * can create the output directories. It can also write the shared user model, user model factory
 * and base fixture files. It then runs one save step per test category. Each category has a loop
 * overload that walks the repository and a per-name overload that finds one item, asks a generator
 * helper for its code lines and passes them to SaveSourceCodeFile, with a header where one
 * applies.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
    /// <summary>
    /// Implements ITestGenerator. The repository and configuration are set once in the constructor
    /// and read by every method, so output reflects their state at the moment a method runs.
    /// </summary>
    public class GenericTestGenerator : ITestGenerator
    {
        protected GenericObjectRepository objectRepository;
        protected TestGeneratorConfiguration configuration;
        protected List<string> testTypes;

        /// <summary>
        /// Stores both arguments without checking them; null values are only reported once Execute
        /// runs.
        /// </summary>
        public GenericTestGenerator(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration)
        {
            this.objectRepository = objectRepository;
            this.configuration = configuration;
        }
        public void Execute()
        {
            // These three checks run before any directory or file is touched, so a missing
            // repository, configuration or ProjectName leaves the disk unchanged. ProjectName also
            // feeds the user model file names.
            if (objectRepository == null)
            {
                throw new ArgumentException(string.Format("WebObjectRepository must have a value..."));
            }

            if (configuration == null)
            {
                throw new ArgumentException(string.Format("Configuration must have a value..."));
            }

            if (configuration.ProjectName == null)
            {
                throw new ArgumentException(string.Format("ProjectName must have a value - Preload may be needed..."));
            }


            // With GenerateDirectories off, the category folders must already exist. Most save
            // steps check Directory.Exists and write nothing otherwise.
            if (configuration.GenerateDirectories)
            {
                GenerateDirectories();
            }

            // Native files go straight under TestCodeGeneratorPath. The two base fixture paths are
            // a configured name plus .cs: a BaseTestFixtureName of BaseFixture gives
            // TestCodeGeneratorPath\BaseFixture.cs.
            if (configuration.IncludeNatives)
            {
                SaveUserModelFile(configuration.TestCodeGeneratorPath);
                SaveUserModelFactoryFile(configuration.TestCodeGeneratorPath);

                SaveBaseTestFixtureFile(configuration.TestCodeGeneratorPath + "\\" + configuration.BaseTestFixtureName + ".cs");
                SaveBaseTestFixtureConfigurationFile(configuration.TestCodeGeneratorPath + "\\" + configuration.BaseTestFixtureConfigurationName + ".cs");
            }

            // Each category folder is TestCodeGeneratorPath joined by a backslash to the
            // configured subdirectory name.
            SaveTestFactories(configuration.TestCodeGeneratorPath + "\\" + configuration.FactoryDirectory);
            SaveTestFactoryExtensions(configuration.TestCodeGeneratorPath + "\\" + configuration.ExtensionDirectory);
            SaveTestLoginTests(configuration.TestCodeGeneratorPath + "\\" + configuration.LoginDirectory);
            SaveTestMenuTests(configuration.TestCodeGeneratorPath + "\\" + configuration.MenuDirectory);
            SaveTestPageTests(configuration.TestCodeGeneratorPath + "\\" + configuration.PageDirectory);
            SaveTestComponentTests(configuration.TestCodeGeneratorPath + "\\" + configuration.ComponentDirectory);
            SaveTestNavigationTests(configuration.TestCodeGeneratorPath + "\\" + configuration.NavigationDirectory);
            SaveTestFillFormTests(configuration.TestCodeGeneratorPath + "\\" + configuration.FillFormDirectory);
            SaveTestRecordTests(configuration.TestCodeGeneratorPath + "\\" + configuration.RecordDirectory);
        }

        /// <summary>
        /// Builds a new extension class for the given name and writes it without a header. As with
        /// the other saves, an existing file is replaced only if OverwriteExistingFiles is set.
        /// </summary>
        public void CreateExtensionClassFile(string fileName, string name)
        {
            var listOfCodeLines = GenericTestGeneratorExtensions.GenerateExtensionClassFile(configuration, name);
            SaveSourceCodeFile(null, listOfCodeLines, fileName);
        }

        public void CreateExtensionClassMethod(string fileName, string name, string description, string parameters, string target = null)
        {
            // The new method is merged into existing content, so the file must already exist. It
            // is read whole into a list of lines.
            if (!File.Exists(fileName))
            {
                throw new FileNotFoundException("Extension file was not found...\n" + fileName);
            }

            var listOfExtensionCodeLines = new List<string>();
            // ReadLine returns each line without its terminator and returns null at end of file,
            // which ends the loop.
            using (var file = new StreamReader(fileName))
            {
                string line = string.Empty;
                while ((line = file.ReadLine()) != null)
                {
                    listOfExtensionCodeLines.Add(line);
                }
            }

            var shortName = Path.GetFileNameWithoutExtension(fileName);
            // With no target given, one is derived from the file name. LoginPageFactory.cs gives
            // LoginPageFactory, then LoginPageModel. The second Replace covers names already
            // holding Model: UserModelFactory becomes UserModelModel, then UserModel.
            if (string.IsNullOrEmpty(target))
            {
                target = shortName.Replace("Factory", "Model")
                    .Replace("ModelModel", "Model");
            }

            // The helper returns the whole new file content, not just the added method. Overwrite
            // is forced to true so the write happens whatever OverwriteExistingFiles says.
            var newListOfExtensionCodeLines = GenericTestGeneratorExtensions.GenerateExtensionClassMethod(listOfExtensionCodeLines, name, description, parameters, target);

            // The method is written into the file it was read from.
            SaveSourceCodeFile(null, newListOfExtensionCodeLines, fileName, true);
        }

        /// <summary>
        /// Loops over every page in the repository. The per-name overload does the checks and
        /// writing, so it can also be called alone to regenerate one page's factory.
        /// </summary>
        internal void SaveTestFactories(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestFactories(directory, page.Name);
            }
        }

        /// <summary>
        /// Writes a factory only when factories and fill forms are both enabled and the directory
        /// already exists. Unlike the extension step, it never creates the directory.
        /// </summary>
        internal void SaveTestFactories(string directory, string className)
        {
            if (configuration.IncludeFactories && configuration.IncludeFillForms && Directory.Exists(directory))
            {
                // Single throws if no page, or more than one page, carries className, so page
                // names must be unique in the repository.
                var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                if (page == null || page.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                // A page named Login gives directory\LoginFactory.cs, written with the standard
                // header.
                var fileName = directory + "\\" + page.Name + "Factory.cs";

                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                // The false flag selects the factory form of the class; the extension step calls
                // the same helper with true.
                var listOfCodeLines = GenericTestGeneratorFactories.GenerateTestFactoryClass(objectRepository, configuration, page, false);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestFactoryExtensions(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestFactoryExtensions(directory, page.Name);
            }
        }

        /// <summary>
        /// Unlike the other per-name steps, this one needs IncludeFactories, IncludeFillForms and
        /// IncludeFillFormTests all set. It creates its own directory rather than relying on
        /// GenerateDirectories.
        /// </summary>
        internal void SaveTestFactoryExtensions(string directory, string className)
        {
            if (configuration.IncludeFactories && configuration.IncludeFillForms && configuration.IncludeFillFormTests)
            {
                if (!Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }

                // Checked again after CreateDirectory, so no lookup or write happens if the folder
                // still does not exist.
                if (Directory.Exists(directory))
                {
                    var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                    if (page == null || page.Name == null)
                    {
                        throw new ArgumentException(string.Format("Properties must have a value..."));
                    }

                    var fileName = directory + "\\" + page.Name + "Factory.cs";

                    // An existing extension file is never replaced here, even with
                    // OverwriteExistingFiles set. Methods added to it by
                    // CreateExtensionClassMethod therefore survive later runs.
                    if (!File.Exists(fileName))
                    {
                        var listOfCodeLines = GenericTestGeneratorFactories.GenerateTestFactoryClass(objectRepository, configuration, page, true);
                        // No header is added, matching CreateExtensionClassFile.
                        SaveSourceCodeFile(null, listOfCodeLines, fileName);
                    }
                }
            }
        }

        /// <summary>
        /// Login tests are one file per run, not one per repository item. With SubProjectName null
        /// the file is LoginTests.cs; with Admin it is LoginAdminTests.cs.
        /// </summary>
        internal void SaveTestLoginTests(string directory)
        {
            if (configuration.IncludeLoginTests && Directory.Exists(directory))
            {
                var name = string.Format("{0}\\Login{1}Tests.cs", directory, (configuration.SubProjectName != null ? configuration.SubProjectName : ""));
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorLoginTests.GenerateTestLoginTestsClass(configuration);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, name);
            }
        }

        /// <summary>
        /// Menus follow the same pattern as pages: loop over the list, then look each one up again
        /// by name.
        /// </summary>
        internal void SaveTestMenuTests(string directory)
        {
            var listOfMenus = objectRepository.GetListOfMenus();

            foreach (var menu in listOfMenus)
            {
                SaveTestMenuTests(directory, menu.Name);
            }
        }

        internal void SaveTestMenuTests(string directory, string className)
        {
            if (configuration.IncludeMenuTests && Directory.Exists(directory))
            {
                var menu = objectRepository.GetListOfMenus().Single(d => d.Name == className);

                if (menu == null || menu.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                // Page tests use the same Tests.cs suffix. Keeping MenuDirectory and PageDirectory
                // distinct stops a menu and a page with the same name from targeting one path.
                var fileName = directory + "\\" + menu.Name + "Tests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorMenuTests.GenerateTestMenuTestsClass(configuration, menu);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestPageTests(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestPageTests(directory, page.Name);
            }
        }

        /// <summary>
        /// Needs only IncludePageTests and an existing folder. The generator receives the whole
        /// repository as well as the page.
        /// </summary>
        internal void SaveTestPageTests(string directory, string className)
        {
            if (configuration.IncludePageTests && Directory.Exists(directory))
            {
                var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                if (page == null || page.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                var fileName = directory + "\\" + page.Name + "Tests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorPageTests.GeneratePageTestClass(objectRepository, configuration, page);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestComponentTests(string directory)
        {
            var listOfComponents = objectRepository.GetListOfComponents();

            foreach (var component in listOfComponents)
            {
                SaveTestComponentTests(directory, component.Name);
            }
        }

        /// <summary>
        /// Components are looked up in their own list, so a component may share a name with a page
        /// without making Single throw.
        /// </summary>
        internal void SaveTestComponentTests(string directory, string className)
        {
            if (configuration.IncludeComponentTests && Directory.Exists(directory))
            {
                var component = objectRepository.GetListOfComponents().Single(d => d.Name == className);

                if (component == null || component.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                var fileName = directory + "\\" + component.Name + "Tests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorComponentTests.GenerateComponentTestClass(objectRepository, configuration, component);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestNavigationTests(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestNavigationTests(directory, page.Name);
            }
        }

        /// <summary>
        /// The suffix is NavigationTests.cs, so Login gives LoginNavigationTests.cs.
        /// GenerateDirectories makes this folder whenever IncludeNavigationTests is set, even with
        /// no pages, in which case the loop writes nothing.
        /// </summary>
        internal void SaveTestNavigationTests(string directory, string className)
        {
            if (configuration.IncludeNavigationTests && Directory.Exists(directory))
            {
                var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                if (page == null || page.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                var fileName = directory + "\\" + page.Name + "NavigationTests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorNavigationTests.GenerateTestNavigationClass(objectRepository, configuration, page);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestFillFormTests(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestFillFormTests(directory, page.Name);
            }
        }

        internal void SaveTestFillFormTests(string directory, string className)
        {
            // Requires IncludeFillForms as well as IncludeFillFormTests. GenerateDirectories
            // creates the folder on IncludeFillFormTests alone, so the folder can exist and stay
            // empty.
            if (configuration.IncludeFillFormTests && configuration.IncludeFillForms && Directory.Exists(directory))
            {
                var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                if (page == null || page.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                var fileName = directory + "\\" + page.Name + "FillFormTests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorFillFormTests.GenerateTestFillFormTestsClass(objectRepository, configuration, page);

                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void SaveTestRecordTests(string directory)
        {
            var listOfPages = objectRepository.GetListOfPages();

            foreach (var page in listOfPages)
            {
                SaveTestRecordTests(directory, page.Name);
            }
        }

        internal void SaveTestRecordTests(string directory, string className)
        {
            // Writes directory\<Name>RecordTests.cs for each page when IncludeRecordTests is set
            // and the folder exists.
            if (configuration.IncludeRecordTests && Directory.Exists(directory))
            {
                var page = objectRepository.GetListOfPages().Single(d => d.Name == className);

                if (page == null || page.Name == null)
                {
                    throw new ArgumentException(string.Format("Properties must have a value..."));
                }

                var fileName = directory + "\\" + page.Name + "RecordTests.cs";
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorRecordTests.GenerateTestRecordTestsClass(objectRepository, configuration, page);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        /// <summary>
        /// Unlike the category steps, the two base fixture saves take a full file name and do not
        /// check that its folder exists.
        /// </summary>
        internal void SaveBaseTestFixtureFile(string fileName)
        {
            var listOfHeaderCodeLines = GenerateSourceCodeHeader();
            var listOfCodeLines = GenericTestGeneratorBaseTestFixture.GenerateBaseTestFixtureClass(configuration);
            SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
        }

        internal void SaveBaseTestFixtureConfigurationFile(string fileName)
        {
            var listOfHeaderCodeLines = GenerateSourceCodeHeader();
            var listOfCodeLines = GenericTestGeneratorBaseTestFixtureConfiguration.GenerateBaseTestFixtureConfigurationClass(configuration);
            SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
        }

        /// <summary>
        /// ProjectName Shop with SubProjectName Admin gives directory\ShopAdminUserModel.cs; with
        /// SubProjectName null it is ShopUserModel.cs. An empty SubProjectName takes the else
        /// branch and yields the same name as null.
        /// </summary>
        internal void SaveUserModelFile(string directory)
        {
            if (Directory.Exists(directory))
            {
                string fileName;

                if (configuration.SubProjectName == null)
                {
                     fileName = directory + "\\" + configuration.ProjectName + "UserModel.cs";
                }
                else
                {
                     fileName = directory + "\\" + configuration.ProjectName + configuration.SubProjectName + "UserModel.cs";
                }
                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorUtilities.GenerateTestUserModel(configuration);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        /// <summary>
        /// Uses the same naming as SaveUserModelFile with a UserModelFactory.cs suffix, so the two
        /// files pair up for one project and subproject.
        /// </summary>
        internal void SaveUserModelFactoryFile(string directory)
        {
            if (Directory.Exists(directory))
            {
                string fileName;
                if (configuration.SubProjectName == null)
                {
                     fileName = directory + "\\" + configuration.ProjectName + "UserModelFactory.cs";
                }
                else
                {
                     fileName = directory + "\\" + configuration.ProjectName + configuration.SubProjectName + "UserModelFactory.cs";
                }

                var listOfHeaderCodeLines = GenerateSourceCodeHeader();
                var listOfCodeLines = GenericTestGeneratorFactories.GenerateTestUserModelFactory(configuration);
                SaveSourceCodeFile(listOfHeaderCodeLines, listOfCodeLines, fileName);
            }
        }

        internal void GenerateDirectories()
        {
            // The factory folder is made when factories and fill forms are on and any of menus,
            // components or pages is non-empty. The single | operators evaluate all three counts
            // instead of stopping at the first true one. Only page factories are later written
            // into this folder.
            if ((configuration.IncludeFactories && (objectRepository.GetListOfMenus().Count > 0 | objectRepository.GetListOfComponents().Count > 0 | objectRepository.GetListOfPages().Count > 0)) && configuration.IncludeFillForms)
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.FactoryDirectory);
            }

            // The login, navigation, fill form and record folders depend only on their flags, not
            // on what the repository holds.
            if (configuration.IncludeLoginTests)
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.LoginDirectory);
            }

            if ((configuration.IncludeMenuTests && objectRepository.GetListOfMenus().Count > 0))
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.MenuDirectory);
            }

            if ((configuration.IncludeComponentTests && objectRepository.GetListOfComponents().Count > 0))
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.ComponentDirectory);
            }

            if ((configuration.IncludePageTests && objectRepository.GetListOfPages().Count > 0))
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.PageDirectory);
            }

            if (configuration.IncludeNavigationTests)
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.NavigationDirectory);
            }

            if (configuration.IncludeFillFormTests)
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.FillFormDirectory);
            }

            if (configuration.IncludeRecordTests)
            {
                GenerateDirectory(configuration.TestCodeGeneratorPath, configuration.RecordDirectory);
            }
        }

        /// <summary>
        /// Joins with a backslash, as the save steps do, so a folder made here matches the path
        /// they later check.
        /// </summary>
        internal void GenerateDirectory(string path, string directory)
        {
            if (!Directory.Exists(path + "\\" + directory))
            {
                Directory.CreateDirectory(path + "\\" + directory);
            }
        }

        /// <summary>
        /// Central write step. An empty code list writes nothing, not even the header. Header lines
        /// are prepended as given, and only the code lines pass through FormatCodeFile.
        /// </summary>
        internal void SaveSourceCodeFile(List<string> listOfHeaderLines, List<string> listOfCodeLines, string filename, bool overwrite = false)
        {
            if (listOfCodeLines.Count > 0)
            {
                var newListOfCodeLines = new List<string>();
                if (listOfHeaderLines != null) { newListOfCodeLines.AddRange(listOfHeaderLines);}
                newListOfCodeLines.AddRange(GeneratorUtilities.FormatCodeFile(listOfCodeLines));
                // Whether an existing file is replaced is decided by OverwriteExistingFiles in the
                // configuration, unless the caller asks to overwrite.
                GeneratorUtilities.SaveListOfLinesAsFile(filename, newListOfCodeLines, overwrite || configuration.OverwriteExistingFiles);
            }
        }

        /// <summary>
        /// Returns an empty list when IncludeHeaderComment is off, which SaveSourceCodeFile treats
        /// the same as no header. Otherwise it returns four lines; the last is blank to separate
        /// the comment from the code.
        /// </summary>
        internal List<string> GenerateSourceCodeHeader()
        {
            var listOfLines = new List<string>();

            if (configuration.IncludeHeaderComment)
            {
                listOfLines.Add(string.Format("/// <summary>"));
                listOfLines.Add(string.Format("/// Automatically generated by Test Generator in FenleLia"));
                listOfLines.Add(string.Format("/// </summary>"));
                listOfLines.Add(string.Format(""));
            }

            return listOfLines;
        }
    }
}
