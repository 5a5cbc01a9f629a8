/*
 * Holds three settable strings for a build: a solution file, a working directory and a project
 * configuration.
 */
namespace FenleLia.Utilities
{
    public class VisualStudioBuildConfiguration
    {
        private string _SolutionFile;
        private string _WorkingDirectory;
        private string _ProjectConfiguration;

        /// <summary>
        /// Each value is stored as given, null included, with no checks.
        /// </summary>
        public string SolutionFile { get => _SolutionFile; set => _SolutionFile = value; }
        public string WorkingDirectory { get => _WorkingDirectory; set => _WorkingDirectory = value; }
        public string ProjectConfiguration { get => _ProjectConfiguration; set => _ProjectConfiguration = value; }
    }
}
