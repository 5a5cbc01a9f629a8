using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Diagnostics;

using Microsoft.Build.Evaluation;

namespace FenleLia.Utilities
{
	public static class VisualStudioUtilities
	{
		/// <summary>
		/// Adds all relevant source files to the given project.
		/// </summary>
		/// <param name="projectPath">source code directory</param>
		public static void AddSourceFilesInProject(String projectPath)
		{
			if (Directory.Exists(projectPath))
			{
				List<String> csprojList = Directory.GetFiles(projectPath, "*.csproj").ToList<String>();

				// Does nothing unless exactly one project file is in the directory, since the
				// target would otherwise be ambiguous.
				if (csprojList.Count == 1)
				{
					String projectFile = csprojList[0];

					AddSourceFilesInProject(projectPath, projectFile);
				}
			}
		}

		/// <summary>
		/// Adds all relevant source files to the given project.
		/// </summary>
		/// <param name="projectPath">source code directory</param>
		/// <param name="projectFile">project file</param>
		public static void AddSourceFilesInProject(String projectPath, String projectFile)
		{
			foreach (String directory in Directory.GetDirectories(projectPath).ToList<String>())
			{
				// Skips build output and the Properties folder; the match is on the name ending,
				// so any folder ending in these words is skipped too.
				if (!directory.EndsWith("bin")	// compiled files will have been built upon this point, so ignore them...
					&& !directory.EndsWith("obj") // compiled files will have been built upon this point, so ignore them...
					&& !directory.EndsWith("Properties")
					)
				{
					AddSourceFilesInProject(directory, projectFile);
				}
			}

			foreach (String fileName in Directory.GetFiles(projectPath, "*.cs").ToList<String>())
			{
				AddSourceFileInProject(fileName, projectFile);
			}
		}

		/// <summary>
		/// Add the given file to the given project.
		/// </summary>
		public static void AddSourceFileInProject(String fileName, String projectFile)
		{
			// Project-relative path, so it can match EvaluatedInclude. Example:
			// "C:\src\App\Models\A.cs" with project "C:\src\App\App.csproj" becomes "Models\A.cs".
			fileName = fileName.Replace(Path.GetDirectoryName(projectFile) + Path.DirectorySeparatorChar, "");

			Project msBuildProject = new Project(projectFile);

			// Skips files already listed, so repeated runs add no duplicate Compile items and save
			// only when something changed.
			if (msBuildProject.Items.FirstOrDefault(i => i.EvaluatedInclude == fileName) == null)
			{
				msBuildProject.AddItem("Compile", fileName);
				msBuildProject.Save();
			}

			// Unloading drops the project from the global collection, so the next call for another
			// file loads it afresh from disk instead of clashing with an already loaded copy.
			msBuildProject.ProjectCollection.UnloadProject(msBuildProject);
		}

		public static void RemoveSourceFilesInProject(String projectPath)
		{
			if (Directory.Exists(projectPath))
			{
				List<String> csprojList = Directory.GetFiles(projectPath, "*.csproj").ToList();

				if (csprojList.Count == 1)
				{
					String projectFile = csprojList[0];

					List<String> fileNamesList = new List<String>();

					Project msbProject = new Project(projectFile);

					foreach (ProjectItem item in msbProject.GetItems("Compile"))
					{
						// Filters on the include text as written in the project file, so wildcard
						// or property-based includes are compared unexpanded.
						if (item.UnevaluatedInclude.EndsWith(".cs")
							&& !item.UnevaluatedInclude.StartsWith("bin")	// compiled files will have been built upon this point, so ignore them...
							&& !item.UnevaluatedInclude.StartsWith("obj")  // compiled files will have been built upon this point, so ignore them...
							&& !item.UnevaluatedInclude.StartsWith("Properties")
							)
						{
							fileNamesList.Add(item.UnevaluatedInclude);
						}
					}

					// The names are collected and the project unloaded first because each removal
					// below loads, edits and saves the project file again.
					msbProject.ProjectCollection.UnloadProject(msbProject);

					foreach (String fileName in fileNamesList)
					{
						RemoveSourceFileInProject(fileName, projectFile);
					}
				}
			}
		}

		public static void RemoveSourceFileInProject(String fileName, String projectFile)
		{
			Project msBuildProject = new Project(projectFile);

			// Only a matching evaluated include is removed; a name not in the project leaves the
			// file unchanged and unsaved.
			if (msBuildProject.Items.FirstOrDefault(i => i.EvaluatedInclude == fileName) != null)
			{
				ProjectItem pi = msBuildProject.Items.FirstOrDefault(i => i.EvaluatedInclude == fileName);

				msBuildProject.RemoveItem(pi);
				msBuildProject.Save();
			}

			msBuildProject.ProjectCollection.UnloadProject(msBuildProject);
		}

		/// <summary>
		/// Builds a project configuration of a given Visual Studio Solution using MSBuild
		/// </summary>
		/// <param name="configuration">project build configuration info</param>
		/// <returns>exit code</returns>
		public static Int32 BuildVisualStudioSolution(VisualStudioBuildConfiguration configuration)
		{
			String batFile = Path.Combine(configuration.WorkingDirectory, "VisualStudioBuild.bat");
			SaveVisualStudioBuildBatchFile(batFile, configuration.SolutionFile, configuration.ProjectConfiguration);

			// A batch file is started through the command interpreter, as Windows does.
			ProcessStartInfo processStartInfo = new ProcessStartInfo("cmd.exe", String.Format("/c \"{0}\"", batFile));
			processStartInfo.UseShellExecute = false;
			processStartInfo.WorkingDirectory = configuration.WorkingDirectory;

			//RUN the build batch file and WAIT until complete, before continuing on...
			using (Process process = Process.Start(processStartInfo))
			{
				// Blocks until the script ends; a failed build waits at the pause for a key press
				// before returning.
				process.WaitForExit();

				return process.ExitCode;
			}
		}

		private static void SaveVisualStudioBuildBatchFile(String batFile, String solutionFile, String configurationName)
		{
			// Quotes or percent signs would break out of the quoted path or expand as variables in
			// the generated batch script.
			if (!String.IsNullOrEmpty(solutionFile) && solutionFile.IndexOfAny(new[] { '"', '%' }) >= 0)
			{
				throw new ArgumentException("Solution file contains invalid characters...", "solutionFile");
			}

			// The configuration name is written unquoted, so shell operators, quotes and percent
			// signs are rejected.
			if (!String.IsNullOrEmpty(configurationName) && configurationName.IndexOfAny(new[] { '&', '|', '<', '>', '^', '"', '%' }) >= 0)
			{
				throw new ArgumentException("Configuration name contains invalid characters...", "configurationName");
			}

			List<String> lines = new List<String>();

			String msbuildFullPath = GetMsBuildToolPath();
			String nugetFullPath = GetNuGetToolPath();

			lines.Add(String.Format("@echo off"));
			lines.Add(String.Format(""));
			// Packages are restored before MSBuild runs so package references resolve during the
			// build.
			lines.Add(String.Format(@"""{0}"" restore ""{1}""", nugetFullPath, solutionFile));
			if (!String.IsNullOrEmpty(configurationName))
			{
				lines.Add(String.Format(@"""{0}"" ""{1}"" -p:Configuration={2}", msbuildFullPath, solutionFile, configurationName));
			}
			else
			{
				lines.Add(String.Format(@"""{0}"" ""{1}""", msbuildFullPath, solutionFile));
			}
			lines.Add(String.Format(""));
			// Bracketed quoted comparison still parses when errorlevel is empty; on failure the
			// script pauses so the output stays visible.
			lines.Add(String.Format(@"if NOT [""%errorlevel%""]==[""0""] ("));
			lines.Add(String.Format(@"    pause"));
			lines.Add(String.Format(@"    exit /b %errorlevel%"));
			lines.Add(String.Format(@") else ("));
			lines.Add(String.Format(@"    timeout /t 1"));
			lines.Add(String.Format(@"    exit /b %errorlevel%"));
			lines.Add(String.Format(@")"));

			SaveListOfLinesAsFile(batFile, lines);
		}

		/// <summary>
		/// Save a given list of lines to the file with the specified file name.
		/// </summary>
		public static void SaveListOfLinesAsFile(String fileName, List<String> listOfLines)
		{
			if (String.IsNullOrEmpty(fileName))
			{
				throw new ArgumentNullException("Filename must have a value...");
			}

			// The directory must already exist; it is not created here.
			if (!Directory.Exists(Path.GetDirectoryName(fileName)))
			{
				throw new DirectoryNotFoundException("Directory '" + Path.GetDirectoryName(fileName) + "' must exist...");
			}

			using (StreamWriter sw = new StreamWriter(fileName))
			{
				foreach (String line in listOfLines)
				{
					sw.WriteLine(line);
				}
			}
		}

		/// <summary>
		/// Get the full path of the default NuGet tool executable.
		/// </summary>
		public static String GetNuGetToolPath()
		{
			String nugetFullPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "nuget.exe");

			//NOTE: can override by creating an environment variable =
			//set NUGET=C:\Tools\nuget.exe
			String environmentVariable = System.Environment.GetEnvironmentVariable("NUGET");
			// A non-empty NUGET variable replaces the default beside the running application;
			// either way the file must exist.
			if (!String.IsNullOrEmpty(environmentVariable))
			{
				nugetFullPath = environmentVariable;
			}

			if (!File.Exists(nugetFullPath))
			{
				throw new FileNotFoundException("NuGet executable file was not found...\n" + nugetFullPath);
			}
			else
			{
				return nugetFullPath;
			}
		}

		/// <summary>
		/// Get the full path of MsBuild.
		/// </summary>
		public static String GetMsBuildToolPath()
		{
			String msbuildFullPath = @"C:\Program Files (x86)\Microsoft Visual Studio\2019\Community\MSBuild\Current\Bin\MSBuild.exe";

			//NOTE: can override by creating an environment variable =
			//set MSBUILD=C:\Program Files (x86)\Microsoft Visual Studio\2019\Community\MSBuild\Current\Bin\MSBuild.exe
			String environmentVariable = System.Environment.GetEnvironmentVariable("MSBUILD");
			// A non-empty MSBUILD variable replaces the fixed default path, which is checked like
			// any other.
			if (!String.IsNullOrEmpty(environmentVariable))
			{
				msbuildFullPath = environmentVariable;
			}

			if (!File.Exists(msbuildFullPath))
			{
				throw new FileNotFoundException("MsBuild executable file was not found...\n" + msbuildFullPath);
			}
			else
			{
				return msbuildFullPath;
			}
		}
	}
}
