/*
 * Small code-line builders shared by the test generators. They emit the per-project user model
 * class, the field that creates one through a factory, the usings of a test file and the
 * attributes placed on each test. The user model type name is built the same way in two places, so
 * the field's type matches the emitted class.
 */
using System;
using System.Collections.Generic;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorUtilities
    {
        internal static List<string> GenerateUserModelCodeLines(TestGeneratorConfiguration configuration)
        {
            List<String> lines = new List<string>();

            // Used as the factory method name, so the emitted field always calls Default().
            string userModel = "Default";

            // With ProjectName "Shop" and SubProjectName "Admin" this emits: private
            // ShopAdminUserModel userModel = ShopAdminUserModelFactory.Default(); An empty
            // SubProjectName takes the else branch but gives the same name as null.
            if (configuration.SubProjectName == null)
                lines.Add($"private {configuration.ProjectName}UserModel userModel = {configuration.ProjectName}UserModelFactory.{userModel}();");
            else
                lines.Add($"private {configuration.ProjectName}{configuration.SubProjectName}UserModel userModel = {configuration.ProjectName}{configuration.SubProjectName}UserModelFactory.{userModel}();");

            return lines;
        }

        internal static List<string> GenerateTestsCategories(TestGeneratorConfiguration configuration, string category, bool ignored)
        {
            List<string> lines = new List<string>();

            // IsNullOrEmpty is used here, so an empty SubProjectName adds no Application
            // attribute.
            if (!String.IsNullOrEmpty(configuration.SubProjectName))
                lines.Add($"[Application(\"{configuration.SubProjectName}\")]");

            lines.Add($"[Category(\"{category}\")]");

            // When ignored is true, the test still gets its Category attribute and also an Ignore
            // attribute with a fixed reason.
            if (ignored)
                lines.Add($"[Ignore(\"Could not find navigation path...\")]");

            return lines;
        }

        internal static List<string> GenerateTestsUsings(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"using NUnit.Framework;");
            lines.Add($"using Renroria.NUnit.Utilities;");
            lines.Add($"");

            return lines;
        }

        internal static List<string> GenerateTestUserModel(TestGeneratorConfiguration configuration)
        {
            List<string> lines = new List<string>();

            lines.Add($"using System;");
            lines.Add($"");
            lines.Add($"namespace {configuration.NameSpaceTests}");
            lines.Add($"{{");
            // Uses the same null test and concatenation as GenerateUserModelCodeLines, so this
            // class name matches the type of the emitted userModel field.
            if (configuration.SubProjectName == null)
                lines.Add($"public class {configuration.ProjectName}UserModel");
            else
                lines.Add($"public class {configuration.ProjectName}{configuration.SubProjectName}UserModel");
            lines.Add($"{{");
            lines.Add($"public string UserId {{ get; set; }}");
            lines.Add($"public string Password {{ get; set; }}");
            lines.Add($"}}");          
            lines.Add($"}}");

            return lines;
        }
    }
}
