using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Renroria.Xml.NunitParser
{
    /// <summary>
    /// The test suites of one or more NUnit 3 result files, read for the test report.
    /// </summary>
    public class TestProject
    {
        /// <summary>
        /// The category given to a fixture that has none.
        /// </summary>
        public const string DefaultCategory = "Uncategorized";

        private readonly Dictionary<string, int> mapOfCategorySortIds = new Dictionary<string, int>();

        /// <summary>
        /// Full names of the fixtures loaded so far; a fixture met again in a later file is skipped.
        /// </summary>
        private readonly HashSet<string> loadedFixtures = new HashSet<string>();

        public bool IncludeOutput { get; set; }
        public bool IncludeStackTrace { get; set; }
        public bool IncludeMessage { get; set; }
        public bool IncludeNameSpaces { get; set; }

        public List<TestSuite> ListOfTestSuites { get; } = new List<TestSuite>();
        public List<TestProperty> ListOfProperties { get; } = new List<TestProperty>();

        /// <summary>
        /// Orders the categories as the test generator writes them.
        /// </summary>
        public void SetupDefaultMapOfCategorySortIds()
        {
            mapOfCategorySortIds.Clear();
            foreach (var category in new[] { "LoginTests", "MenuTests", "PageTests", "ComponentTests", "NavigationTests", "FillFormTests", "RecordTests" })
                mapOfCategorySortIds.Add(category, mapOfCategorySortIds.Count);
        }

        /// <summary>
        /// Reads "name,value" lines into the properties. A missing file adds nothing.
        /// </summary>
        public void SetupPropertiesByCommaSeparatedFile(string path)
        {
            if (!File.Exists(path))
                return;

            foreach (var line in File.ReadAllLines(path).Where(l => l.Contains(",")))
            {
                var index = line.IndexOf(',');
                ListOfProperties.Add(new TestProperty { Name = line.Substring(0, index).Trim(), Value = line.Substring(index + 1).Trim() });
            }
        }

        /// <summary>
        /// The distinct categories of the suites: the mapped ones in map order, the others after
        /// them by name.
        /// </summary>
        public IEnumerable<string> CreateListOfCategories()
        {
            return ListOfTestSuites.Select(suite => suite.Category).Distinct()
                .OrderBy(category => mapOfCategorySortIds.ContainsKey(category) ? mapOfCategorySortIds[category] : int.MaxValue)
                .ThenBy(category => category, StringComparer.Ordinal)
                .ToList();
        }

        /// <summary>
        /// Adds a test suite for each test fixture in an NUnit 3 result file.
        /// </summary>
        public void LoadNUnitXmlFile(string path)
        {
            var document = XDocument.Load(path);
            var runStart = (string)document.Root.Attribute("start-time");

            foreach (var fixture in document.Descendants("test-suite").Where(s => (string)s.Attribute("type") == "TestFixture"))
            {
                if (!loadedFixtures.Add((string)fixture.Attribute("fullname")))
                    continue;

                var start = ((string)fixture.Attribute("start-time") ?? runStart ?? File.GetLastWriteTimeUtc(path).ToString("u")).Split(' ', 'T');
                var suite = new TestSuite
                {
                    Name = (string)fixture.Attribute(IncludeNameSpaces ? "fullname" : "name"),
                    Category = GetProperty(fixture, "Category") ?? DefaultCategory,
                    Id = (string)fixture.Attribute("id"),
                    Description = GetProperty(fixture, "Description"),
                    Output = IncludeOutput ? GetOutput(fixture) : null,
                    StackTrace = IncludeStackTrace ? GetText(fixture, "failure", "stack-trace") : null,
                    Message = IncludeMessage ? GetMessage(fixture) : null,
                    Result = GetResult(fixture),
                    Date = start[0],
                    Time = start.Length > 1 ? start[1].TrimEnd('Z') : ""
                };

                foreach (var test in fixture.Descendants("test-case"))
                {
                    suite.ListOfTestCases.Add(new TestCase
                    {
                        Name = (string)test.Attribute("name"),
                        Output = IncludeOutput ? GetOutput(test) : null,
                        StackTrace = IncludeStackTrace ? GetText(test, "failure", "stack-trace") : null,
                        Message = IncludeMessage ? GetMessage(test) : null,
                        Result = GetResult(test),
                        Category = GetProperty(test, "Category") ?? suite.Category
                    });
                }

                ListOfTestSuites.Add(suite);
            }
        }

        private static string GetProperty(XElement element, string name)
        {
            return element.Elements("properties").Elements("property").Where(p => (string)p.Attribute("name") == name).Select(p => (string)p.Attribute("value")).FirstOrDefault();
        }

        private static string GetText(XElement element, string parent, string child)
        {
            return element.Elements(parent).Elements(child).Select(e => e.Value).FirstOrDefault();
        }

        private static string GetMessage(XElement element)
        {
            return GetText(element, "failure", "message") ?? GetText(element, "reason", "message");
        }

        /// <summary>
        /// The output with its lines ended by CRLF, which the report splits on.
        /// </summary>
        private static string GetOutput(XElement element)
        {
            return element.Elements("output").Select(e => e.Value.Replace("\r\n", "\n").Replace("\n", "\r\n")).FirstOrDefault();
        }

        /// <summary>
        /// NUnit's result names, with Warning counted as Passed and anything else unknown as
        /// Inconclusive.
        /// </summary>
        private static string GetResult(XElement element)
        {
            var result = (string)element.Attribute("result");
            if (result == "Warning")
                return NUnitResults.Passed.ToString();
            return Enum.GetNames(typeof(NUnitResults)).Contains(result) ? result : NUnitResults.Inconclusive.ToString();
        }
    }
}
