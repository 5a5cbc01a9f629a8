/*
 * Produces the source lines of the generated BaseTestFixtureConfiguration class from an embedded
 * text resource. The namespace, browser and URL from the configuration are filled into its
 * placeholders.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Renroria.Web.TestGenerator
{
    internal class GenericTestGeneratorBaseTestFixtureConfiguration
    {      
        internal static List<string> GenerateBaseTestFixtureConfigurationClass(TestGeneratorConfiguration configuration)
        {
            if (configuration.NameSpaceTests == null)
                throw new ArgumentException($"Configuration NameSpaceTests must have a value...");

            if (configuration.Url == null)
                throw new ArgumentException($"Configuration ApplicationURL must have a value...");

            // $0, $1 and $2 become NameSpaceTests, Browser and Url. The text is then split on
            // Environment.NewLine and each line is trimmed. Browser is not checked, and
            // string.Replace with a null value removes the placeholder.
            List<string> lines = Properties.Resources.BaseTestFixtureConfiguration.Replace("$0", configuration.NameSpaceTests).Replace("$1", configuration.Browser).Replace("$2", configuration.Url).Split(new[] { Environment.NewLine }, StringSplitOptions.None).Select(p => p.Trim()).ToList();

            return lines;
        }
    }
}
