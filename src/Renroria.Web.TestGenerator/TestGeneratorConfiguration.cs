using System.Linq;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.TestGenerator
{
    /// <summary>
    /// Configuration for the Test Generator
    /// </summary>
    public class TestGeneratorConfiguration
    {
        /// <summary>
        /// The name of the project to generate.
        /// </summary>
        public string ProjectName { get; set; }

        /// <summary>
        /// The Sub Project name. If null, all files are generated within the project diretory.
        /// </summary>
        public string SubProjectName { get; set; }

        /// <summary>
        /// Test Code Generator location on parent directory.
        /// </summary>
        public string TestCodeGeneratorPath { get; set; }

        /// <summary>
        /// The name of the Factory directory.
        /// </summary>
        public readonly string FactoryDirectory = TestGenerator.TestCodeGenerator.FactoryDirectory;

        /// <summary>
        /// The name of the login directory.
        /// </summary>
        public readonly string LoginDirectory = TestGenerator.TestCodeGenerator.LoginDirectory;

        /// <summary>
        /// The name of the menu directory.
        /// </summary>
        public readonly string MenuDirectory = TestGenerator.TestCodeGenerator.MenuDirectory;

        /// <summary>
        /// The name of the directory that has page tests.
        /// </summary>
        public readonly string PageDirectory = TestGenerator.TestCodeGenerator.PageDirectory;

        /// <summary>
        /// The name of the directory that has navigation tests.
        /// </summary>
        public readonly string NavigationDirectory = TestGenerator.TestCodeGenerator.NavigationDirectory;

        /// <summary>
        /// The name of the directory that has fill form tests.
        /// </summary>
        public readonly string FillFormDirectory = TestGenerator.TestCodeGenerator.FillFormDirectory;

        /// <summary>
        /// The name of the record directory.
        /// </summary>
        public readonly string RecordDirectory = TestGenerator.TestCodeGenerator.RecordDirectory;

        /// <summary>
        /// The name of the component directory That has Sub Component Tests.
        /// </summary>
        public readonly string ComponentDirectory = TestGenerator.TestCodeGenerator.ComponentDirectory;

        /// <summary>
        /// The name of the extension directory. This is where extension methods go.
        /// </summary>
        public readonly string ExtensionDirectory = TestGenerator.TestCodeGenerator.ExtensionDirectory;

        /// <summary>
        /// The Name Space of the Repository.
        /// </summary>
        public string NameSpaceRepository { get; set; }

        /// <summary>
        /// The Name Space of the Tests.
        /// </summary>
        public string NameSpaceTests { get; set; }

        /// <summary>
        /// The base names here are copied from TestCodeGenerator's static members when the
        /// configuration is created. Being readonly, they cannot be set per instance afterwards.
        /// </summary>
        public readonly string BaseTestFixtureName = TestGenerator.TestCodeGenerator.BaseTestFixtureName;

        public readonly string BaseTestFixtureConfigurationName = TestGenerator.TestCodeGenerator.BaseTestFixtureConfigurationName;

        public readonly string BasePageName = TestGenerator.TestCodeGenerator.BasePageName;

        public readonly string BaseMenuName = TestGenerator.TestCodeGenerator.BaseMenuName;

        public readonly string BaseComponentName = TestGenerator.TestCodeGenerator.BaseComponentName;

        /// <summary>
        /// The login page class the code generator writes.
        /// </summary>
        public readonly string LoginPageName = "LoginPage";

        /// <summary>
        /// The Url that the Repository is operating against. This is used to run Selenium Tests.
        /// </summary>
        public string Url { get; set; }

        /// <summary>
        /// The Browser the Repository is operating against. This is used to run Selenium Tests.
        /// </summary>
        public string Browser { get; set; }

        /// <summary>
        /// The UserId the Repository is operating against. This is used to run Selenium Tests.
        /// </summary>
        public string UserId { get; set; }

        /// <summary>
        /// The Password the Repository is operating against. This is used to run Selenium Tests.
        /// </summary>
        public string Password { get; set; }

        /// <summary>
        /// Optionally include Natives.cs
        /// </summary>
        public bool IncludeNatives { get; set; }

        /// <summary>
        /// Optionally include Login tests from the generated tests.
        /// </summary>
        public bool IncludeLoginTests { get; set; }

        /// <summary>
        /// Optionally include Menu tests from the generated tests.
        /// </summary>
        public bool IncludeMenuTests { get; set; }

        /// <summary>
        /// Optionally include Page tests from the generated tests.
        /// </summary>
        public bool IncludePageTests { get; set; }

        /// <summary>
        /// Optionally include Component tests from the generated tests.
        /// </summary>
        public bool IncludeComponentTests { get; set; }

        /// <summary>
        /// Optionally include Factory tests from the generated tests.
        /// </summary>
        public bool IncludeFactories { get; set; }

        /// <summary>
        /// Optionally include navigation tests from the generated tests.
        /// </summary>
        public bool IncludeNavigationTests { get; set; }

        /// <summary>
        /// Optionally include fill form tests from the generated tests.
        /// </summary>
        public bool IncludeFillFormTests { get; set; }

        /// <summary>
        /// Optionally include record tests from the generated tests.
        /// </summary>
        public bool IncludeRecordTests { get; set; }

        /// <summary>
        /// Optionally include the test headers
        /// </summary>
        public bool IncludeHeaderComment { get; set; }

        /// <summary>
        /// Optionally include FillForms.
        /// </summary>
        public bool IncludeFillForms { get; set; }

        /// <summary>
        /// This flag is a plain setting. Nothing in this class reads it, so its effect depends on
        /// the code that consumes the configuration.
        /// </summary>
        public bool GenerateDirectories { get; set; }

        /// <summary>
        /// This flag is a plain setting with no default beyond false. Its effect on existing files
        /// is decided wherever the configuration is consumed.
        /// </summary>
        public bool OverwriteExistingFiles { get; set; }
    }
}
