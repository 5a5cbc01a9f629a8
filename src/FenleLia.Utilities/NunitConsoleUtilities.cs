#region Information
// Class:   FenleLia.Utilities.NunitConsoleUtilities
#endregion
namespace FenleLia.Utilities
{
    #region Using directives
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    #endregion

    /// <summary>
    /// A class for handling running nunit tests via the nunit-console program.
    /// </summary>
    public class NunitConsoleUtilities
    {
        #region Public methods
        /// <summary>
        /// A function to run a nunit test.
        /// </summary>
        /// <param name="configuration">Nunit run configuration.</param>
        /// <returns>The exit code of the Nunit program.</returns>
        public static int RunNunitTest(NunitConsoleRunConfiguration configuration)
        {
            // Error checking
            if (string.IsNullOrEmpty(configuration.SourceFile) == true)
                throw new FileNotFoundException("The configuration property SourceFile must be specified...\n" + configuration.SourceFile);
            // A missing source file fails here, before any batch file is written.
            if (File.Exists(configuration.SourceFile) == false)
                throw new FileNotFoundException("The configuration SourceFile file was not found...\n" + configuration.SourceFile);

            // Any non-empty value passes; an unknown name later runs the whole project with no
            // filter.
            if (string.IsNullOrEmpty(configuration.TestType) == true)
                throw new ArgumentException("The configuration property TestType must be specified...");

            if (string.IsNullOrEmpty(configuration.OutputFile) == true)
                throw new FileNotFoundException("The configuration property OutputFile must be specified...\n" + configuration.OutputFile);
            // The output directory also receives the batch file and the screenshot and screencast
            // paths, so it must exist first.
            if (Directory.Exists(Path.GetDirectoryName(configuration.OutputFile)) == false)
                throw new DirectoryNotFoundException("The configuration OutputFile directory was not found...\n" + Path.GetDirectoryName(configuration.OutputFile));

            // Make batch file to run test
            string batFile = Path.Combine(Path.GetDirectoryName(configuration.OutputFile), "NunitTestRun.bat");
            // Rewrites the same NunitTestRun.bat each run, so two runs sharing an output directory
            // overwrite each other's script.
            NunitConsoleUtilities.CreateNunitTestBatchFile(batFile, configuration);

            // A batch file is started through the command interpreter, as Windows does.
            ProcessStartInfo processInfo = new ProcessStartInfo("cmd.exe", string.Format("/c \"{0}\"", batFile));
            processInfo.UseShellExecute = false;

            // Relative paths inside the script resolve against the output directory.
            processInfo.WorkingDirectory = Path.GetDirectoryName(configuration.OutputFile);
            
            // Run Nunit and wait for finish
            using (Process newProcess = Process.Start(processInfo))
            {
                // Blocks with no timeout; a script stuck on its pause line keeps this call waiting
                // until a key is pressed.
                newProcess.WaitForExit();

                // Return exit code from Nunit
                return newProcess.ExitCode;
            }
        }

        /// <summary>
        /// A function to create a batch file to run a nunit test.
        /// </summary>
        /// <param name="fileName">Batch file name.</param>
        /// <param name="configuration">Nunit run configuration.</param>
        public static void CreateNunitTestBatchFile(string fileName, NunitConsoleRunConfiguration configuration)
        {
            // Order matters: variables are set before the console line so the test process
            // inherits them.
            List<string> linesToWriteToFile = new List<string>();

            // Resolved first, so a missing console fails before anything is written.
            string nunitConsole = NunitConsoleUtilities.GetNunitConsoleToolPath();

            // Add lines to write to batch file
            linesToWriteToFile.Add(string.Format("@echo off"));
            linesToWriteToFile.Add(string.Format(""));

            if (string.IsNullOrEmpty(configuration.ApplicationUrl) == false)
            {
                // The quoted form set "NAME=value" keeps trailing spaces and special characters
                // out of the value; percent signs are doubled so cmd does not expand them.
                linesToWriteToFile.Add(string.Format("set \"RENRORIA_APPLICATION_URL={0}\"", EscapeBatchValue(configuration.ApplicationUrl)));
            }

            // Always written; a null BrowserType gives an empty value.
            linesToWriteToFile.Add(string.Format("set \"RENRORIA_BROWSER={0}\"", EscapeBatchValue(configuration.BrowserType)));

            if (configuration.BrowserWindowSize != null)
            {
                linesToWriteToFile.Add(string.Format("set \"RENRORIA_WINDOW_SIZE={0}\"", EscapeBatchValue(configuration.BrowserWindowSize)));
            }
            if (configuration.BrowserHeadless == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_HEADLESS=True"));
            }

            if (configuration.ScreenShots == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENSHOTS=True"));
                if (configuration.ScreenShotsPreservePassed == true)
                    linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENSHOTS_PRESERVE_PASSED=True"));
                // Path is not quoted or escaped, unlike the values above.
                linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENSHOTS_PATH=" + Path.GetDirectoryName(configuration.OutputFile)));
            }
            if (configuration.ScreenCasts == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENCASTS=True"));
                if (configuration.ScreenCastsPreservePassed == true)
                    linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENCASTS_PRESERVE_PASSED=True"));
                linesToWriteToFile.Add(string.Format("set RENRORIA_SCREENCASTS_PATH=" + Path.GetDirectoryName(configuration.OutputFile)));
            }

            if (configuration.Highlight == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_HIGHLIGHT=True"));
                linesToWriteToFile.Add(string.Format("set RENRORIA_HIGHLIGHT_TIMEOUT=" + configuration.HighlightTimeOut));
            }
            if (configuration.Delay == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_DELAY=True"));
                linesToWriteToFile.Add(string.Format("set RENRORIA_DELAY_TIMEOUT=" + configuration.DelayTimeOut));
            }
            if (configuration.StatusMessages == true)
            {
                linesToWriteToFile.Add(string.Format("set RENRORIA_STATUSMESSAGES=True"));
            }

            linesToWriteToFile.Add(string.Format(""));

            // Starts null; string concatenation treats null as empty, so no options leaves an
            // empty slot in the command line.
            string options = null;

            if (string.IsNullOrEmpty(configuration.ProjectConfiguration) == false)
            {
                options += string.Format("--config={0} ", configuration.ProjectConfiguration);
            }

            if (configuration.ScreenCasts == true)
            {
                // Screencast runs force the 32-bit runner.
                options += "--x86 ";
            }

            // The Category and Class filters are mutually exclusive; other TestType values add no
            // filter.
            if (configuration.TestType != NunitConsoleRunConfiguration.NunitOptions.Project.ToString())
            {
                if (configuration.TestType == NunitConsoleRunConfiguration.NunitOptions.Category.ToString())
                {
                    // Example: TestName "Smoke" gives --where "cat == Smoke".
                    options += string.Format("--where \"cat == {0}\"", EscapeBatchValue(configuration.TestName));
                }
                else if (configuration.TestType == NunitConsoleRunConfiguration.NunitOptions.Class.ToString())
                {
                    options += string.Format("--where \"class == {0}\"", EscapeBatchValue(configuration.TestName));
                }
            }

            // Example: "C:\t\nunit3-console.exe" "C:\a\Tests.dll" --config=Debug  --result=
            // "C:\out\r.xml".
            linesToWriteToFile.Add(string.Format("\"{0}\" \"{1}\" {2} --result=\"{3}\"", nunitConsole, configuration.SourceFile, options, configuration.OutputFile));
            linesToWriteToFile.Add(string.Format(""));
            // Brackets and quotes keep the comparison valid if errorlevel expands to nothing.
            linesToWriteToFile.Add(string.Format(@"if NOT [""%errorlevel%""]==[""0""] ("));
            // Pauses only on failure so the console window stays open for reading.
            linesToWriteToFile.Add(string.Format(@"    pause"));
            linesToWriteToFile.Add(string.Format(@"    exit /b %errorlevel%"));
            linesToWriteToFile.Add(string.Format(") else ("));
            // Short wait on success, then the exit code is passed back as the process exit code.
            linesToWriteToFile.Add(string.Format(@"    timeout /t 1"));
            linesToWriteToFile.Add(string.Format(@"    exit /b %errorlevel%"));
            linesToWriteToFile.Add(string.Format(")"));

            // Save file
            NunitConsoleUtilities.SaveListOfLinesAsFile(fileName, linesToWriteToFile);
        }

        /// <summary>
        /// A function to save a list of strings as a file.
        /// </summary>
        /// <param name="fileName">The file name to save the lines to.</param>
        /// <param name="listOfLines">The list of strings to write to the file.</param>
        public static void SaveListOfLinesAsFile(string fileName, List<string> listOfLines)
        {
            // Checked again here because this method is public and callable on its own.
            if (string.IsNullOrEmpty(fileName) == true)
                throw new ArgumentNullException("Filename must have a value...");

            if (Directory.Exists(Path.GetDirectoryName(fileName)) == false)
                throw new DirectoryNotFoundException("Directory '" + Path.GetDirectoryName(fileName) + "' must exist...");

            // Write all lines to file
            using (StreamWriter file = new StreamWriter(fileName))
            {
                // StreamWriter overwrites any existing file with default UTF-8 encoding.
                foreach (string line in listOfLines)
                    file.WriteLine(line);
            }
        }

        /// <summary>
        /// A function to return the nunit-console program path.
        /// </summary>
        /// <returns>A string containing the path of the nunit-console program.</returns>
        public static string GetNunitConsoleToolPath()
        {
            // Check for value in NUNITCONSOLE environment variable
            string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "nunit3-console.exe");

            // A non-empty NUNITCONSOLE value replaces the default next to the running assembly.
            string environmentVariable = Environment.GetEnvironmentVariable("NUNITCONSOLE");
            if (string.IsNullOrEmpty(environmentVariable) == false)
                path = environmentVariable;

            // Check if path exists
            if (File.Exists(path) == false)
                throw new FileNotFoundException("Nunit3 Console executable file was not found...\n" + path);

            // Either source must name an existing file, otherwise an exception is thrown above.
            return path;
        }    
        #endregion

        #region Private methods
        /// <summary>
        /// A function to escape a value written into the batch file.
        /// </summary>
        /// <param name="value">The value to escape.</param>
        /// <returns>The value with percent signs doubled.</returns>
        private static string EscapeBatchValue(string value)
        {
            // Null stays null; "50%" becomes "50%%", which cmd reads back as "50%".
            return value?.Replace("%", "%%");
        }
        #endregion
    }
}
