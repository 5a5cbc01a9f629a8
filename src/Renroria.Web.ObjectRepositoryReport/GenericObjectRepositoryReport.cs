/*
 * Renders an object repository as HTML lines and, through Execute, writes them to a file. Execute
 * checks the configuration, builds a head with styling and a title, and adds the statistics,
 * page-object and sitemap sections, each behind its own flag. It then hands the lines to
 * SaveListOfLinesAsFile. The static GetObjectRepositoryReport builds a similar document but
 * returns the lines instead of saving them, ignores any configuration and takes its head from the
 * caller. The content of each section comes from one of the three static generator classes, and
 * each returns its own list of lines.
 */
using System;
using System.Collections.Generic;
using System.IO;

using Renroria.Web.ObjectRepository; 

namespace Renroria.Web.ObjectRepositoryReport
{
  public class GenericObjectRepositoryReport : IObjectRepositoryReport
  {
    /// <summary>
    /// The whole page is built in memory before anything is written, so a failed check or a section
    /// that throws leaves no new file. Three checks run first: a null configuration, an empty
    /// ObjectRepositoryPath or an empty Name each stops with an ArgumentException. The repository
    /// itself is not checked here.
    /// </summary>
    public void Execute()
    {
      if (configuration == null)
        throw new ArgumentException(string.Format("Configuration must have a value..."));
      if (string.IsNullOrEmpty(configuration.ObjectRepositoryPath))
        throw new ArgumentException(string.Format("Configuration ObjectRepositoryPath must have a value..."));
      if (string.IsNullOrEmpty(configuration.Name))
        throw new ArgumentException(string.Format("Configuration Name must have a value..."));

      List<string> listOfPageCodeLines = new List<string>();

      listOfPageCodeLines.Add(string.Format("<!DOCTYPE html>"));
      listOfPageCodeLines.Add(string.Format("<html>"));
      listOfPageCodeLines.Add(string.Format("<head>"));
      listOfPageCodeLines.Add(string.Format("<link rel=\"stylesheet\" href=\"https://bootswatch.com/4/flatly/bootstrap.css\">"));
      listOfPageCodeLines.Add(string.Format("<style>"));
      // Doubled braces are string.Format escapes and come out as single literal braces in the CSS.
      listOfPageCodeLines.Add(string.Format(".container {{ margin-left: 30px; }}"));
      listOfPageCodeLines.Add(string.Format("th {{ text-align: center; }} .large-section {{ margin-bottom: 1cm; }} .small-section {{ margin-bottom: 0.5cm; }}"));
      listOfPageCodeLines.Add(string.Format("</style>"));
      listOfPageCodeLines.Add(string.Format("</head>"));
      listOfPageCodeLines.Add(string.Format("<body>"));

      listOfPageCodeLines.Add(string.Format("<div class=\"container\">"));

      // Title of report
      if (string.IsNullOrEmpty(configuration.Header))
        listOfPageCodeLines.Add(string.Format("<h1>{0} Object Repository Report</h1>", configuration.ProjectName));
      else
        listOfPageCodeLines.Add(string.Format("<h1>{0}</h1>", configuration.Header));

      // Each enabled section gets a line break and an h2 heading before its content; with all
      // three flags false the page holds only the title.
      if (configuration.IncludeStatitics)
      {
        listOfPageCodeLines.Add(string.Format("<br>"));
        listOfPageCodeLines.Add(string.Format("<h2>Statistics</h2>"));
        listOfPageCodeLines.AddRange(Web.ObjectRepositoryReport.GenericObjectRepositoryReportStatistics.GenerateStatisticsCodeLines(objectRepository));
      }

      if (configuration.IncludePages)
      {
        listOfPageCodeLines.Add(string.Format("<br>"));
        listOfPageCodeLines.Add(string.Format("<h2>Page Objects</h2>"));
        listOfPageCodeLines.AddRange(Web.ObjectRepositoryReport.GenericObjectRepositoryReportPageObjects.GeneratePageObjectsCodeLines(objectRepository));
      }

      if (configuration.IncludeSiteMap)
      {
        listOfPageCodeLines.Add(string.Format("<br>"));
        listOfPageCodeLines.Add(string.Format("<h2>Sitemap</h2>"));
        listOfPageCodeLines.AddRange(Web.ObjectRepositoryReport.GenericObjectRepositoryReportSiteMap.GenerateSiteMapCodeLines(objectRepository));
      }

      // This will add whitespace below last element...
      listOfPageCodeLines.Add(string.Format("<br>"));

      listOfPageCodeLines.Add(string.Format("</div>"));
      listOfPageCodeLines.Add(string.Format("</body>"));
      listOfPageCodeLines.Add(string.Format("</html>"));

      // A null or empty SubProjectName formats as nothing. Name "Report" with SubProjectName "Web"
      // gives ReportWeb.html, and with no SubProjectName it gives Report.html.
      string reportName = string.Format("{0}{1}", configuration.Name, configuration.SubProjectName);
      // The directory and file name are joined with a backslash separator. The directory must
      // already exist, because SaveListOfLinesAsFile checks for it but does not create it.
      SaveListOfLinesAsFile(configuration.ObjectRepositoryPath + @"\" + reportName + ".html", listOfPageCodeLines);
    }


    /// <summary>
    /// Set once by the constructor and read by Execute. Neither is validated at construction, so a
    /// null configuration only surfaces when Execute runs.
    /// </summary>
    protected GenericObjectRepository objectRepository = null;
    protected ObjectRepositoryReportConfiguration configuration = null;

    public GenericObjectRepositoryReport(GenericObjectRepository objectRepository, ObjectRepositoryReportConfiguration configuration)
    {
      this.objectRepository = objectRepository;
      this.configuration = configuration;
    }


    /// <summary>
    /// Emits all three sections unconditionally and writes no file. listOfHeaderLines is inserted
    /// verbatim between &lt;html&gt; and &lt;body&gt;, so a caller who wants a head element
    /// supplies it whole. A non-empty title wraps the content in the header and footer blocks, and
    /// a null or empty title omits both.
    /// </summary>
    static public List<string> GetObjectRepositoryReport(GenericObjectRepository objectRepository, List<string> listOfHeaderLines = null, string title = null)
    {
      List<string> listOfHtmlCodeLines = new List<string>();

      listOfHtmlCodeLines.Add(string.Format("<!DOCTYPE html>"));
      listOfHtmlCodeLines.Add(string.Format("<html>"));
      if (listOfHeaderLines != null)
        listOfHtmlCodeLines.AddRange(listOfHeaderLines);
      listOfHtmlCodeLines.Add(string.Format("<body>"));
      if (!string.IsNullOrEmpty(title))
        listOfHtmlCodeLines.AddRange(GetHeaderListOfLines(title));
      listOfHtmlCodeLines.Add(string.Format("<div>"));
      listOfHtmlCodeLines.Add(string.Format("<h1>Object Repository</h1>"));

      listOfHtmlCodeLines.Add(string.Format("<h2>Statistics</h2>"));
      listOfHtmlCodeLines.AddRange(GenericObjectRepositoryReportStatistics.GenerateStatisticsCodeLines(objectRepository));

      listOfHtmlCodeLines.Add(string.Format("<h2>Page Objects</h2>"));
      listOfHtmlCodeLines.AddRange(GenericObjectRepositoryReportPageObjects.GeneratePageObjectsCodeLines(objectRepository));

      listOfHtmlCodeLines.Add(string.Format("<h2>Sitemap</h2>"));
      listOfHtmlCodeLines.AddRange(GenericObjectRepositoryReportSiteMap.GenerateSiteMapCodeLines(objectRepository));
      listOfHtmlCodeLines.Add(string.Format("<br>"));

      listOfHtmlCodeLines.Add(string.Format("</div>"));
      if (!string.IsNullOrEmpty(title))
        listOfHtmlCodeLines.AddRange(GetFooterListOfLines());
      listOfHtmlCodeLines.Add(string.Format("</body>"));
      listOfHtmlCodeLines.Add(string.Format("</html>"));

      return listOfHtmlCodeLines;
    }


    static List<string> GetHeaderListOfLines(string title)
    {
      List<string> listOfLines = new List<string>();

      listOfLines.Add(string.Format("<header>"));
      listOfLines.Add(string.Format("<div class='Header'>"));
      listOfLines.Add(string.Format("<b>{0}</b>", title));
      listOfLines.Add(string.Format("</div>"));
      listOfLines.Add(string.Format("</header>"));

      return listOfLines;
    }

    /// <summary>
    /// Fixed footer text, used only together with the header block.
    /// </summary>
    static List<string> GetFooterListOfLines()
    {
      List<string> listOfLines = new List<string>();

      listOfLines.Add(@"<footer>");
      listOfLines.Add(@"<div class='Footer'>");
      listOfLines.Add(@"Powered by Renroria ApS");
      listOfLines.Add(@"</div>");
      listOfLines.Add(@"</footer>");

      return listOfLines;
    }


    /// <summary>
    /// An empty name or a missing directory is rejected before the file is opened. A bare name with
    /// no directory part gives an empty directory string, and Directory.Exists reports that as
    /// absent. StreamWriter replaces any existing file, each list entry becomes one line, and the
    /// using block closes the writer even if a write throws.
    /// </summary>
    internal void SaveListOfLinesAsFile(string fileName, List<string> listOfLines)
    {
      if (string.IsNullOrEmpty(fileName))
        throw new ArgumentNullException(@"Filename must have a value...");

      //  Make sure the directory exist
      if (!Directory.Exists(Path.GetDirectoryName(fileName)))
        throw new DirectoryNotFoundException(@"Directory '"+ Path.GetDirectoryName(fileName) + "' must exist...");


      using (StreamWriter writer = new StreamWriter(fileName))
      {
        foreach(string line in listOfLines)
          writer.WriteLine(line);
      }
    }





  }
}
