/*
 * Builds the HTML pages of a test report from a parsed test project, returning each piece as a
 * list of markup lines. GetFormattedHtmlHeader opens a Content div that only
 * GetFormattedHtmlFooter closes, so the two belong around the body. SaveListOfLinesAsHtmlDocument
 * then wraps the body in a full page with a stylesheet and writes the file. Statistics and grids
 * come from TestReportDataTableGenerator as DataTables, whose cells are rewritten into links,
 * status divs and encoded text before GenericHtmlUtilities renders them. Raw step output is parsed
 * line by line into a small table, comments are merged into the preceding actions, and the result
 * is returned as one HTML table string. The static IncludePageColumn flag is read by both the step
 * parser and the step renderer.
 */
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Renroria.Web.HtmlUtilities;
using Renroria.Xml.NunitParser;

namespace Renroria.Web.TestReport.Generator
{
    /// <summary>
    /// Static helpers that keep no instance state; IncludePageColumn is the only value shared
    /// between calls.
    /// </summary>
    static class TestReportHtmlGenerator
    {
        /// <summary>
        /// Read by FormatOutputStepsAsTable and FormatTableAsHtml. It defaults to false, which
        /// leaves Page cells unfilled and omits the Page cell from each rendered step row. Set it
        /// before pages are generated, because every later call reads its current value.
        /// </summary>
        public static bool IncludePageColumn;

        /// <summary>
        /// fileName must carry its own extension, since none is added here. Characters that are
        /// invalid in file names are stripped from fileName only, not from directory, before the
        /// two are combined. The cleaned name is echoed to the console.
        /// </summary>
        internal static void SaveListOfLinesAsHtmlDocument(string directory, string fileName, List<string> listOfBodyLines)
        {
            fileName = RemoveInvalidFileNameCharacters(fileName);
            List<string> listOfAllHtmlLines = GenericHtmlUtilities.CreatePageCodeLines(listOfBodyLines, GenericHtmlUtilities.CreateStyleSheetCodeLines());
            System.Console.WriteLine(fileName);
            GenericHtmlUtilities.SaveListOfLinesAsFile(Path.Combine(directory, fileName), listOfAllHtmlLines);
        }

        /// <summary>
        /// Splitting on every invalid character and joining the pieces with nothing deletes those
        /// characters. For example, 'Login/Logout' becomes 'LoginLogout', because '/' is invalid on
        /// every platform. Null and empty input both yield an empty string. The grid builders clean
        /// link names with this same function.
        /// </summary>
        internal static string RemoveInvalidFileNameCharacters(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return "";
            }

            return string.Join("", value.Split(Path.GetInvalidFileNameChars()));
        }

        /// <summary>
        /// Neither argument is encoded, so any markup in them reaches the page unchanged. The
        /// trailing Content div is left open; GetFormattedHtmlFooter supplies its closing tag.
        /// </summary>
        internal static List<string> GetFormattedHtmlHeader(string headline, string subline)
        {
            List<string> lines = new List<string>();
            
            lines.Add(string.Format("<header>"));
            lines.Add(string.Format("<div class='Header'>"));
            lines.Add(string.Format("<b>{0}</b>", headline + " Test Report"));
            lines.Add(string.Format("</div>"));
            lines.Add(string.Format("</header>"));
            
            lines.Add(string.Format("<div class='Content'>"));
            lines.Add(string.Format("<h1>{0}</h1>", subline));
            
            return lines;
        }

        /// <summary>
        /// Expects ready-made link lines, such as those from GetFormattedHtmlLink, and places them
        /// under a fixed heading followed by a line break.
        /// </summary>
        internal static List<string> GetFormattedHtmlLinks(List<string> listOfLinkLines)
        {
            List<string> lines = new List<string>() { "<h2>See Also</h2>" };
            lines.AddRange(listOfLinkLines);
            lines.Add("<br>");
            return lines;
        }

        /// <summary>
        /// The leading &lt;/div&gt; closes the Content div opened by GetFormattedHtmlHeader, so
        /// this footer belongs after that header and the body.
        /// </summary>
        internal static List<string> GetFormattedHtmlFooter()
        {
            return new List<string>() { "<br>", "</div>", "<footer>", "<div class='Footer'>", "Powered by Renroria ApS", "</div>", "</footer>" };
        }

        /// <summary>
        /// Both href and name are inserted without encoding, and the href is placed inside single
        /// quotes.
        /// </summary>
        internal static string GetFormattedHtmlLink(string href, string name)
        {
            return string.Format("<a href='{0}'>{1}</a>", href, name);
        }

        /// <summary>
        /// Only lines that contain a closing tag are rewritten. Every opening &lt;a ...&gt; tag and
        /// every &lt;/a&gt; on such a line is removed, which leaves the link text: "&lt;td&gt;&lt;a
        /// href='x.html'&gt;Login&lt;/a&gt;&lt;/td&gt;" becomes "&lt;td&gt;Login&lt;/td&gt;". A
        /// line that holds only an opening tag is kept unchanged.
        /// </summary>
        internal static List<string> RemoveLinksInHtmlCode(List<string> listOfBodyLines)
        {
            List<string> list = new List<string>();

            foreach (string line in listOfBodyLines)
            {
                if (line.Contains("</a>"))
                {
                    string newLine = Regex.Replace(Regex.Replace(line, @"<a[^>]*>", ""), "</a>", "");
                    list.Add(newLine);
                }
                else
                {
                    list.Add(line);
                }
            }

            return list;
        }

        /// <summary>
        /// Sums the four outcome counts over the suites whose Category equals category, then
        /// returns the coverage figure followed by the bar chart for those totals.
        /// </summary>
        internal static List<string> CreateTestPlanStatisticsChartAsHtmlCode(TestProject project, string category)
        {
            int numberOfPassed = 0;
            int numberOfSkipped = 0;
            int numberOfInconclusive = 0;
            int numberOfFailed = 0;

            foreach (TestSuite testSuite in project.ListOfTestSuites)
            {
                // A null or empty category selects every suite, which is how the project-wide
                // callers pass null.
                if (string.IsNullOrEmpty(category) || testSuite.Category == category)
                {
                    numberOfPassed += testSuite.GetNumberOfPassedTests();
                    numberOfSkipped += testSuite.GetNumberOfSkippedTests();
                    numberOfInconclusive += testSuite.GetNumberOfInconclusiveTests();
                    numberOfFailed += testSuite.GetNumberOfFailedTests();
                }
            }

            // The total is built from these four counts alone, and both charts divide by it.
            int numberOfTests = numberOfPassed + numberOfSkipped + numberOfInconclusive + numberOfFailed;

            List<string> list = new List<string>();
            list.AddRange(CreateCoverageChartAsHtmlCode(numberOfTests, numberOfPassed, numberOfSkipped, numberOfInconclusive, numberOfFailed));
            list.AddRange(CreateStatisticsChartAsHtmlCode(numberOfTests, numberOfPassed, numberOfSkipped, numberOfInconclusive, numberOfFailed));
            return list;
        }

        /// <summary>
        /// Only numberOfPassed and numberOfTests are used. For example, 7 passed of 9 gives 77.78,
        /// which the '0' format shows as 78%.
        /// </summary>
        internal static List<string> CreateCoverageChartAsHtmlCode(int numberOfTests, int numberOfPassed, int numberOfSkipped, int numberOfInconclusive, int numberOfFailed)
        {
            List<string> list = new List<string>();
            float percent = ((float)numberOfPassed / numberOfTests) * 100;
            // With zero tests the float division 0/0 yields NaN rather than throwing, so the
            // figure is shown as 0%.
            if (float.IsNaN(percent)) { percent = 0; }
            
            list.Add("<div class='status'>");
            list.Add(string.Format("<span class='statusPercentage'>{0}%<br></span>", percent.ToString("0")));
            list.Add("<span class='statusText'>Passed</span>");
            list.Add("</div>");
            return list;
        }

        internal static List<string> CreateStatisticsChartAsHtmlCode(int numberOfTests, int numberOfPassed, int numberOfSkipped, int numberOfInconclusive, int numberOfFailed)
        {
            // With no tests there is nothing to show, as in the coverage chart.
            if (numberOfTests == 0) { return new List<string>(); }

            // Each share is a float percentage of the total. For example, 3 failed of 40 gives
            // 7.5, which the int cast draws as a segment 7% wide.
            float percentOfSkipped = (100.0f / numberOfTests) * numberOfSkipped;
            float percentOfInconclusive = (100.0f / numberOfTests) * numberOfInconclusive;
            float percentOfFailed = (100.0f / numberOfTests) * numberOfFailed;

            // A nonzero share under 1% would truncate to zero width and vanish, so it is raised by
            // one. For example, 1 failed of 200 is 0.5, becomes 1.5 and draws at 1%. Zero shares
            // stay zero.
            if (percentOfSkipped > 0 && percentOfSkipped < 1) { percentOfSkipped++; };
            if (percentOfInconclusive > 0 && percentOfInconclusive < 1) { percentOfInconclusive++; };
            if (percentOfFailed > 0 && percentOfFailed < 1) { percentOfFailed++; };

            List<string> list = new List<string>();
            list.Add(string.Format("<p style=\"color: gray; font-style: italic; margin: 8px; \">{0} Failed, {1} Inconclusive, {2} Skipped, {3} Passed Tests</p>", numberOfFailed, numberOfInconclusive, numberOfSkipped, numberOfPassed));
            // The outer bar's own background stands for the passed share. The failed, inconclusive
            // and skipped segments float left inside it in that order, and whatever width they
            // leave uncovered shows through.
            list.Add(string.Format("<div style=\"width: 100%; height: 1em; background-color: #2ECC40\">"));
            list.Add(string.Format("<div style=\"width: {0}%; height: 1em; background-color: #FF4136; float: left\"></div>", (int)percentOfFailed));
            list.Add(string.Format("<div style=\"width: {0}%; height: 1em; background-color: #FFA636; float: left\"></div>", (int)percentOfInconclusive));
            list.Add(string.Format("<div style=\"width: {0}%; height: 1em; background-color: #FFDC00; float: left\"></div>", (int)percentOfSkipped));
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// Renders the project properties as a properties table inside a Section div, passing false
        /// as the second argument where the statistics tables pass true.
        /// </summary>
        internal static List<string> GetDataTableOfProjectPropertiesAsHtmlCode(TestProject project)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfProjectProperties(project);
            List<string> list = new List<string>() { "<div class='Section'>" };
            list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, false));
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// Null suite, status and column request statistics for the whole project. The table sits
        /// in the left cell and the project-wide chart in the right cell of a one-row layout table.
        /// </summary>
        internal static List<string> GetDataTableOfTestPlanStatisticsAsHtmlCode(TestProject project)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfStatistics(project, null, null, null);
            List<string> list = new List<string>() { "<div class='Section'>", "<table><tr>", "<td>" };
            list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, true));
            list.Add("</td>");
            list.Add("<td class='status'>");
            list.AddRange(CreateTestPlanStatisticsChartAsHtmlCode(project, null));
            list.Add("</td>");
            list.Add("</tr></table>");
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// The suite argument filters both the statistics table and the chart. For the chart it is
        /// compared with each suite's Category, and null or empty shows the whole project.
        /// </summary>
        internal static List<string> GetDataTableOfTestSuiteStatisticsAsHtmlCode(TestProject project, string suite, string status)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfStatistics(project, suite, status, NUnitColumns.Testsuite.ToString());
            List<string> list = new List<string>() { "<div class='Section'>", "<table><tr>", "<td>" };
            list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, true));
            list.Add("</td>");
            list.Add("<td class='status'>");
            list.AddRange(CreateTestPlanStatisticsChartAsHtmlCode(project, suite));
            list.Add("</td>");
            list.Add("</tr></table>");
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// Statistics are requested by the test case column, but the chart beside them always
        /// covers all suites.
        /// </summary>
        internal static List<string> GetDataTableOfTestCaseStatisticsAsHtmlCode(TestProject project)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfStatistics(project, null, null, NUnitColumns.Testcase.ToString());
            List<string> list = new List<string>() { "<div class='Section'>", "<table><tr>", "<td>" };
            list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, true));
            list.Add("</td>");
            list.Add("<td class='status'>");
            list.AddRange(CreateTestPlanStatisticsChartAsHtmlCode(project, null));
            list.Add("</td>");
            list.Add("</tr></table>");
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// The four grid builders follow one pattern. Each fetches a DataTable and names it after
        /// header, turns the name cell into a link to prefix plus the cleaned name plus '.html',
        /// wraps each status in a div, then renders the grid. For example, name 'Login/Logout' with
        /// prefix 'suite_' links to 'suite_LoginLogout.html' with the text 'LoginLogout'.
        /// </summary>
        internal static List<string> GetDataTableOfTestSuitesAsHtmlCode(TestProject project, string prefix, string header, string suite, string status)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTestSuites(project, suite, status);
            dataTable.TableName = header;
            string value;

            foreach (DataRow row in dataTable.Rows)
            {
                value = row[NUnitColumns.Name.ToString()].ToString();
                value = RemoveInvalidFileNameCharacters(value);
                row[NUnitColumns.Name.ToString()] = GetFormattedHtmlLink(prefix + value + ".html", value);
            }

            foreach (DataRow row in dataTable.Rows)
            {
                string rowStatus = row[NUnitColumns.Status.ToString()].ToString();
                // The status text becomes both the class and the content, so 'Failed' gives <div
                // class='Failed'>Failed</div> and the stylesheet can style each outcome. The value
                // is not encoded.
                row[NUnitColumns.Status.ToString()] = string.Format("<div class='{0}'>{0}</div>", rowStatus);
            }

            return GenericHtmlUtilities.GenerateTableAsGridCodeLines(dataTable);
        }

        /// <summary>
        /// Follows the same steps as the suite grid, but for test cases; links are built from each
        /// row's Name column.
        /// </summary>
        internal static List<string> GetDataTableOfTestCasesAsHtmlCode(TestProject project, string prefix, string header, string suite, string status)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTestCases(project, suite, status);
            dataTable.TableName = header;
            string value;

            foreach (DataRow row in dataTable.Rows)
            {
                value = row[NUnitColumns.Name.ToString()].ToString();
                value = RemoveInvalidFileNameCharacters(value);
                row[NUnitColumns.Name.ToString()] = GetFormattedHtmlLink(prefix + value + ".html", value);
            }

            foreach (DataRow row in dataTable.Rows)
            {
                string rowStatus = row[NUnitColumns.Status.ToString()].ToString();
                row[NUnitColumns.Status.ToString()] = string.Format("<div class='{0}'>{0}</div>", rowStatus);
            }

            return GenericHtmlUtilities.GenerateTableAsGridCodeLines(dataTable);
        }

        /// <summary>
        /// Follows the same steps as the other grids, but the message text is also HTML-encoded.
        /// </summary>
        internal static List<string> GetDataTableOfTestCaseMessagesAsHtmlCode(TestProject project, string prefix, string header, string suite, string status)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTestCasesMessages(project, suite, status);
            dataTable.TableName = header;
            string value;

            foreach (DataRow row in dataTable.Rows)
            {
                value = row[NUnitColumns.Name.ToString()].ToString();
                value = RemoveInvalidFileNameCharacters(value);
                row[NUnitColumns.Name.ToString()] = GetFormattedHtmlLink(prefix + value + ".html", value);
            }

            // When the table has no Message column, only the status cells are rewritten.
            foreach (DataRow row in dataTable.Rows)
            {
                // Messages are plain text, such as "Expected: <True>", so they are encoded.
                if (dataTable.Columns.Contains(NUnitColumns.Message.ToString()))
                {
                    row[NUnitColumns.Message.ToString()] = WebUtility.HtmlEncode(row[NUnitColumns.Message.ToString()].ToString());
                }
                string rowStatus = row[NUnitColumns.Status.ToString()].ToString();
                row[NUnitColumns.Status.ToString()] = string.Format("<div class='{0}'>{0}</div>", rowStatus);
            }
   
            return GenericHtmlUtilities.GenerateTableAsGridCodeLines(dataTable);
        }

        /// <summary>
        /// Unlike the other grids, the link is built from the Testcase column. Each test row
        /// therefore points to its test case page, named prefix plus the cleaned test case name.
        /// </summary>
        internal static List<string> GetDataTableOfTestsAsHtmlCode(TestProject project, string prefix, string header, string suite, string status)
        {
            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTests(project, suite, status);
            dataTable.TableName = header;
            string value;

            foreach (DataRow row in dataTable.Rows)
            {
                value = row[NUnitColumns.Testcase.ToString()].ToString();
                value = RemoveInvalidFileNameCharacters(value);
                row[NUnitColumns.Testcase.ToString()] = GetFormattedHtmlLink(prefix + value + ".html", value);
            }

            foreach (DataRow row in dataTable.Rows)
            {
                string rowStatus = row[NUnitColumns.Status.ToString()].ToString();
                row[NUnitColumns.Status.ToString()] = string.Format("<div class='{0}'>{0}</div>", rowStatus);
            }

            return GenericHtmlUtilities.GenerateTableAsGridCodeLines(dataTable);
        }

        /// <summary>
        /// Formats the suite's setup rows as a properties table inside a codebox. Each formatter
        /// rewrites only the rows whose Property equals its own field name. A row is therefore
        /// changed by at most one formatter, and their order does not affect the result.
        /// </summary>
        internal static List<string> CreateTestCaseSetupAsHtmlCode(string application, TestSuite suite)
        {
            List<string> list = new List<string>() { "<h2>Setup</h2>", "<div class='codebox'>" };

            DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTestCaseSetup(application, suite);
            dataTable.TableName = null;
            FormatTestCasePictureField(dataTable);
            FormatTestCaseVideoField(dataTable);
            FormatTestCaseOutputField(dataTable);
            FormatTestCaseStacktraceField(dataTable);
            FormatTestCaseMessageField(dataTable);
            FormatTestCaseStatusField(dataTable);
            
            list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, true));
            list.Add("</div>");
            return list;
        }

        /// <summary>
        /// Emits one Test heading and codebox per test case, in list order, and an empty suite
        /// yields an empty list. Only output steps, stack traces, messages and status are formatted
        /// here; pictures and videos are not.
        /// </summary>
        internal static List<string> CreateTestCaseTestsAsHtmlCode(TestSuite suite)
        {
            List<string> list = new List<string>();

            foreach (TestCase testCase in suite.ListOfTestCases)
            {
                list.Add("<h2>Test</h2>");
                list.Add("<div class='codebox'>");

                DataTable dataTable = TestReportDataTableGenerator.GetDataTableOfTestCaseTest(testCase);
                dataTable.TableName = null;
                FormatTestCaseOutputField(dataTable);
                FormatTestCaseStacktraceField(dataTable);
                FormatTestCaseMessageField(dataTable);
                FormatTestCaseStatusField(dataTable);
                
                list.AddRange(GenericHtmlUtilities.GenerateTableAsPropertiesCodeLines(dataTable, true));
                list.Add("</div>");
            }

            return list;
        }

        /// <summary>
        /// Like the other field formatters, this works on a property/value table. Rows whose
        /// Property cell equals the field name get their Value cell rewritten in place; all other
        /// rows are left untouched.
        /// </summary>
        internal static void FormatTestCaseStatusField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Status.ToString())                {                    
                    string caption = row[NUnitColumns.Value.ToString()].ToString();
                    row[NUnitColumns.Value.ToString()] = string.Format("<div class='{0}'>{0}</div>", caption);
                }
            }
        }

        /// <summary>
        /// The file name is resolved under ..\Images relative to the page and shown as a
        /// 300-pixel-high thumbnail. The thumbnail links to the full image in a new window, and the
        /// name is inserted without encoding.
        /// </summary>
        internal static void FormatTestCasePictureField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Picture.ToString())
                {
                    string fileName = row[NUnitColumns.Value.ToString()].ToString();
                    
                    string value = "<br><div align=\"center\">";
                    value += "<picture>";
                    value += string.Format("<a class='picture' href=\"..\\Images\\{0}\" target=_blank>", fileName);
                    value += string.Format("<img src=\"..\\Images\\{0}\" height=\"300\" style=\"border: 1px solid black; width: auto;\">", fileName);
                    value += "</a>";
                    value += "</picture>";
                    value += "</div><br>";
                    row[NUnitColumns.Value.ToString()] = value;
                }
            }
        }

        /// <summary>
        /// A video gets only a text link, labelled with its file name, to the same ..\Images
        /// folder, and it opens in a new window.
        /// </summary>
        internal static void FormatTestCaseVideoField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Video.ToString())
                {
                    string fileName = row[NUnitColumns.Value.ToString()].ToString();

                    string value = "<br><div align=\"center\">";
                    value += string.Format("<a class='video' href=\"..\\Images\\{0}\" target=_blank>{0}</a>", fileName);
                    value += "</div><br>";
                    row[NUnitColumns.Value.ToString()] = value;
                }
            }
        }

        /// <summary>
        /// The Steps property holds the raw step output, which is replaced by the HTML table that
        /// FormatOutputStepsAsTable builds.
        /// </summary>
        internal static void FormatTestCaseOutputField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Steps.ToString())
                {
                    string value = row[NUnitColumns.Value.ToString()].ToString();
                    value = FormatOutputStepsAsTable(value);
                    row[NUnitColumns.Value.ToString()] = value;
                }
            }
        }

        /// <summary>
        /// Encoding runs before the replacements so that the inserted &lt;br&gt; and &amp;nbsp;
        /// markup survives. Each newline becomes a line break and each tab becomes eight
        /// non-breaking spaces.
        /// </summary>
        internal static void FormatTestCaseStacktraceField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Stacktrace.ToString())
                {
                    string value = WebUtility.HtmlEncode(row[NUnitColumns.Value.ToString()].ToString());
                    row[NUnitColumns.Value.ToString()] = value.Replace("\n", "<br>").Replace("\t", "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                }
            }
        }

        /// <summary>
        /// Gets the same treatment as stack traces. A carriage return from a Windows line end stays
        /// in the text just before the inserted &lt;br&gt;.
        /// </summary>
        internal static void FormatTestCaseMessageField(DataTable dataTable)
        {
            foreach (DataRow row in dataTable.Rows)
            {
                if (row[NUnitColumns.Property.ToString()].ToString() == NUnitColumns.Message.ToString())
                {
                    string value = WebUtility.HtmlEncode(row[NUnitColumns.Value.ToString()].ToString());
                    row[NUnitColumns.Value.ToString()] = value.Replace("\n", "<br>").Replace("\t", "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                }
            }
        }

        /// <summary>
        /// Parses step output line by line into rows of Type, Date, Page, Message and Comment, with
        /// Delete used as a marker column. For example, the line ACTION - 12:00:01 'Login' Click
        /// button yields mix 'ACTION - 12:00:01', page 'Login' and message 'Click button'. The type
        /// becomes 'action', and Date keeps '12:00:01' once the tag is removed.
        /// </summary>
        internal static string FormatOutputStepsAsTable(string value)
        {
            DataTable table = new DataTable();
            table.Columns.Add("Type");
            table.Columns.Add("Date");
            table.Columns.Add("Page");
            table.Columns.Add("Message");
            table.Columns.Add("Comment");
            table.Columns.Add("Delete");

            // Carriage returns are removed and empty lines dropped, so Windows and Unix line ends
            // produce the same rows.
            List<string> lines = value.Replace("\r", "").Split(new[] { "\n" }, System.StringSplitOptions.RemoveEmptyEntries).ToList<string>();
            // The three lazy groups capture the text before the first quote, the text up to the
            // next quote, and the rest. A line without a quote does not match, and every group of
            // a failed match is empty, which gives a row with empty type and text.
            Regex mixPattern = new Regex("^(.*?)'(.*?)'(.*)$");
            // Matches an upper-case tag followed by a dash, with whitespace required on both sides
            // of the dash.
            Regex typePattern = new Regex(@"([A-Z]+)\s-\s");
            // Captures a trailing word.extension as group 1, with the extension alone in group 2.
            Regex imagePattern = new Regex(@"(\w+\.(\w+))$");
            foreach (string line in lines)
            {
                DataRow row = table.NewRow();

                Match mixMatch = mixPattern.Match(line);

                string mix = mixMatch.Groups[1].Value.Trim();
                string type = GetLogType(mix, typePattern);
                string page = mixMatch.Groups[2].Value.Trim();
                string message = mixMatch.Groups[3].Value.Trim();

                row["Type"] = type;
                // Date is the encoded remainder of the mix after the tag and its dash are removed.
                row["Date"] = WebUtility.HtmlEncode(typePattern.Replace(mix, ""));

                // Comment lines never fill Page, even when the page column is enabled.
                if (IncludePageColumn && (string)row["Type"] != "comment" )
                {
                    row["Page"] = WebUtility.HtmlEncode(page);
                }

                // When the message ends in a png or wmv file name, only that name is kept, so
                // 'Saved C:\shots\login.png' becomes 'login.png'. Any other extension leaves the
                // message whole.
                if (imagePattern.IsMatch(message))
                {
                    Match match = imagePattern.Match(message);
                    if (match.Groups[2].Value == "png" || match.Groups[2].Value == "wmv")
                    {
                        message = match.Groups[1].Value;
                    }
                }

                // Comment lines go to the Comment column so that SortActionComments can move them
                // beside the preceding action.
                if (type != "comment")
                {
                    row["Message"] = WebUtility.HtmlEncode(message);
                }
                else
                {
                    row["Comment"] = WebUtility.HtmlEncode(message);
                }

                table.Rows.Add(row);
            }

            // Merging must come before deletion, because merging is what marks the comment rows
            // for removal.
            SortActionComments(table);
            DeleteEmptyRows(table);

            TestReportDataTableGenerator.DeleteUnusedDataTableColumns(table);
            // Type is needed only for merging and is removed before rendering.
            if (table.Columns.Contains("Type"))
            {
                table.Columns.Remove("Type");
            }

            return FormatTableAsHtml(table);
        }

        /// <summary>
        /// An action row directly followed by a comment row takes that comment and marks the
        /// comment row for deletion by setting Delete. Only the next row is checked, so for action,
        /// comment, comment the first comment is merged and the second stays as its own row. An
        /// action in the last row has nothing to take.
        /// </summary>
        internal static void SortActionComments(DataTable table)
        {
            for (int i = 0; i < table.Rows.Count; i++)
            {
                DataRow rowActionComment = table.Rows[i];

                if ((string)rowActionComment["Type"] == "action")
                {
                    if (i + 1 < table.Rows.Count)
                    {
                        DataRow rowStepComment = table.Rows[i + 1];
                        if ((string)rowStepComment["Type"] == "comment")
                        {
                            rowActionComment["Comment"] = rowStepComment["Comment"];
                            rowStepComment["Delete"] = "true";
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the steps table by string concatenation in a fixed cell order: Date, then Page
        /// when IncludePageColumn is set, then Message, then Comment only while that column exists.
        /// Cell values were already encoded by FormatOutputStepsAsTable, so they are inserted
        /// unchanged.
        /// </summary>
        internal static string FormatTableAsHtml(DataTable table)
        {
            string result = "<table>";
            foreach (DataRow row in table.Rows)
            {
                result += "<tr>";
                // A column without any value was removed, so its cells are left empty.
                result += string.Format("<td class='steps1'>{0}</td>", table.Columns.Contains("Date") ? row["Date"] : "");
                if (IncludePageColumn)
                {
                    result += string.Format("<td class='steps2'>{0}</td>", table.Columns.Contains("Page") ? row["Page"] : "");
                }
                result += string.Format("<td class='steps3'>{0}</td>", table.Columns.Contains("Message") ? row["Message"] : "");
                if (table.Columns.Contains("Comment"))
                {
                    result += string.Format("<td class='steps4'>{0}</td>", row["Comment"]);
                }
                result += "</tr>";
            }
            result += "</table>";
            return result;
        }

        /// <summary>
        /// Maps the first upper-case tag in input to its lower-case type. An unknown tag, or no tag
        /// at all, gives an empty string. Such a line counts as neither action nor comment, so its
        /// text lands in Message.
        /// </summary>
        internal static string GetLogType(string input, Regex typePattern)
        {
            string logType = "";
            if (typePattern.Match(input).Groups[1].Value == "INFO")
            {
                logType = "info";
            }
            else if (typePattern.Match(input).Groups[1].Value == "ACTION")
            {
                logType = "action";
            }
            else if (typePattern.Match(input).Groups[1].Value == "DEBUG")
            {
                logType = "debug";
            }
            else if (typePattern.Match(input).Groups[1].Value == "WARN")
            {
                logType = "warn";
            }
            else if (typePattern.Match(input).Groups[1].Value == "ERROR")
            {
                logType = "error";
            }
            else if (typePattern.Match(input).Groups[1].Value == "COMMENT")
            {
                logType = "comment";
            }
            return logType;
        }

        /// <summary>
        /// Rows whose Delete cell is set are looked up afresh and removed one at a time until none
        /// remain. This avoids changing Rows while it is being enumerated. A table without marked
        /// rows is left unchanged.
        /// </summary>
        internal static void DeleteEmptyRows(DataTable table)
        {
            while (table.AsEnumerable().Any(row => !row.IsNull("Delete")))
            {
                DataRow row = table.AsEnumerable().First((row1) => !row1.IsNull("Delete"));
                table.Rows.Remove(row);
            }
        }
    }
}
