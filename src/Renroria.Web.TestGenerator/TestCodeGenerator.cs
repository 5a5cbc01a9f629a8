namespace Renroria.Web.TestGenerator
{
    /// <summary>
    /// The folder and class names the test generator writes, which the code generator and the
    /// program use as well. A test category is named after its folder.
    /// </summary>
    public static class TestCodeGenerator
    {
        public static readonly string FactoryDirectory = "Factories";
        public static readonly string LoginDirectory = "LoginTests";
        public static readonly string MenuDirectory = "MenuTests";
        public static readonly string PageDirectory = "PageTests";
        public static readonly string NavigationDirectory = "NavigationTests";
        public static readonly string FillFormDirectory = "FillFormTests";
        public static readonly string RecordDirectory = "RecordTests";
        public static readonly string ComponentDirectory = "ComponentTests";
        public static readonly string ExtensionDirectory = "Extensions";

        public static readonly string BaseTestFixtureName = "BaseTestFixture";
        public static readonly string BaseTestFixtureConfigurationName = "BaseTestFixtureConfiguration";
        public static readonly string BasePageName = "BasePage";
        public static readonly string BaseMenuName = "BaseMenu";
        public static readonly string BaseComponentName = "BaseComponent";
    }
}
