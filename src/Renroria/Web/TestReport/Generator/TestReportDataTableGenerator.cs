/*
 * Builds System.Data tables from a parsed NUnit test project for a web test report. There are two
 * shapes: a two-column Property/Value grid for detail views, and a wide grid whose columns cover
 * suites, cases and single tests. Each GetDataTableOf method creates one shape, sets a table name,
 * fills rows through the Add helpers and then calls DeleteUnusedDataTableColumns, so only columns
 * that received a value in some row remain. Column names are NUnitColumns member names via
 * ToString, so the table creators and the row helpers must use the same members. Dates come from
 * separate date and time strings joined with a space and reformatted with the invariant culture.
 */
using System;
using System.Data;
using System.Linq;
using System.Globalization;
using System.Collections.Generic;
using Renroria.Xml.NunitParser;

namespace Renroria.Web.TestReport.Generator
{
    internal static class TestReportDataTableGenerator
    {
        /// <summary>
        /// Columns are added by name only, so both are string columns; callers set TableName
        /// themselves.
        /// </summary>
        internal static DataTable CreatePropertyGridDataTable()
        {
            return new DataTable
            {
                Columns =
                {
                    NUnitColumns.Property.ToString(), NUnitColumns.Value.ToString()
                }
            };
        }

        /// <summary>
        /// Appends one row at the end of the table, setting both cells.
        /// </summary>
        internal static void AddPropertiesGridRecord(DataTable dataTable, string property, string value)
        {
            var dr = dataTable.NewRow();
            dr[NUnitColumns.Property.ToString()] = property;
            dr[NUnitColumns.Value.ToString()] = value;
            dataTable.Rows.Add(dr);
        }

        /// <summary>
        /// Converts the count to text for the string Value column.
        /// </summary>
        internal static void AddPropertyGridRecord(DataTable dataTable, string property, int value)
        {
            AddPropertiesGridRecord(dataTable, property, value.ToString());
        }

        /// <summary>
        /// All fifteen columns are added by name only and are therefore typed string, so ints
        /// assigned by the row helpers below are stored as their text. Each helper fills just a
        /// subset, and columns no row fills are removed later.
        /// </summary>
        internal static DataTable CreateDataGridDataTable()
        {
            return new DataTable
            {
                Columns =
                {
                    NUnitColumns.No.ToString(),
                    NUnitColumns.Id.ToString(),
                    NUnitColumns.Name.ToString(),
                    NUnitColumns.Testcases.ToString(), NUnitColumns.Testcase.ToString(),
                    NUnitColumns.Testsuites.ToString(), NUnitColumns.Testsuite.ToString(),
                    NUnitColumns.Failed.ToString(), NUnitColumns.Inconclusive.ToString(),
                    NUnitColumns.Skipped.ToString(), NUnitColumns.Passed.ToString(), NUnitColumns.Total.ToString(),
                    NUnitColumns.Message.ToString(), NUnitColumns.Date.ToString(),
                    NUnitColumns.Status.ToString()
                }
            };
        }

        /// <summary>
        /// Suite-level row: fills Testcases with the count of grouped suites and leaves Testsuites,
        /// Testsuite, Testcase and Message empty. GetDataTableOfTestSuites passes a null id, so the
        /// Id column holds no value in its rows.
        /// </summary>
        internal static void AddDataGridRecordAsTestSuite(DataTable dataTable, int index, string id, string name,
            int testCases, int passed, int skipped, int inconclusive,
            int failed, int total, string date, string status)
        {
            var dr = dataTable.NewRow();
            dr[NUnitColumns.No.ToString()] = index;
            dr[NUnitColumns.Id.ToString()] = id;
            dr[NUnitColumns.Name.ToString()] = name;
            dr[NUnitColumns.Testcases.ToString()] = testCases;
            dr[NUnitColumns.Failed.ToString()] = failed;
            dr[NUnitColumns.Inconclusive.ToString()] = inconclusive;
            dr[NUnitColumns.Skipped.ToString()] = skipped;
            dr[NUnitColumns.Passed.ToString()] = passed;
            dr[NUnitColumns.Total.ToString()] = total;
            dr[NUnitColumns.Date.ToString()] = date;
            dr[NUnitColumns.Status.ToString()] = status;
            dataTable.Rows.Add(dr);
        }

        /// <summary>
        /// Per-suite row used by GetDataTableOfTestCases; Testsuite receives the category string
        /// the caller passes.
        /// </summary>
        internal static void AddDataGridRecordAsTestCases(DataTable dataTable, int index, string id, string name, string testSuite, int passed, int skipped, int inconclusive,
            int failed, int total, string date, string status)
        {
            var dr = dataTable.NewRow();
            dr[NUnitColumns.No.ToString()] = index;
            dr[NUnitColumns.Id.ToString()] = id;
            dr[NUnitColumns.Name.ToString()] = name;
            dr[NUnitColumns.Testsuite.ToString()] = testSuite;
            dr[NUnitColumns.Failed.ToString()] = failed;
            dr[NUnitColumns.Inconclusive.ToString()] = inconclusive;
            dr[NUnitColumns.Skipped.ToString()] = skipped;
            dr[NUnitColumns.Passed.ToString()] = passed;
            dr[NUnitColumns.Total.ToString()] = total;
            dr[NUnitColumns.Date.ToString()] = date;
            dr[NUnitColumns.Status.ToString()] = status;
            dataTable.Rows.Add(dr);
        }

        /// <summary>
        /// Message-list overload: fills only No, Id, Name, Message, Date and Status, so every count
        /// column stays empty and is dropped afterwards.
        /// </summary>
        internal static void AddDataGridRecordAsTestCases(DataTable dataTable, int index, string id, string name, string message,
            string date, string status)
        {
            var dr = dataTable.NewRow();
            dr[NUnitColumns.No.ToString()] = index;
            dr[NUnitColumns.Id.ToString()] = id;
            dr[NUnitColumns.Name.ToString()] = name;
            dr[NUnitColumns.Message.ToString()] = message;
            dr[NUnitColumns.Date.ToString()] = date;
            dr[NUnitColumns.Status.ToString()] = status;
            dataTable.Rows.Add(dr);
        }

        /// <summary>
        /// Per-test row: as the caller passes them, Testcase receives the suite name and Testsuite
        /// receives the category.
        /// </summary>
        internal static void AddDataGridRecordAsTests(DataTable dataTable, int index, string id, string name, string testSuite, string testCase, string date, string status)
        {
            var dr = dataTable.NewRow();
            dr[NUnitColumns.No.ToString()] = index;
            dr[NUnitColumns.Id.ToString()] = id;
            dr[NUnitColumns.Name.ToString()] = name;
            dr[NUnitColumns.Testcase.ToString()] = testCase;
            dr[NUnitColumns.Testsuite.ToString()] = testSuite;
            dr[NUnitColumns.Date.ToString()] = date;
            dr[NUnitColumns.Status.ToString()] = status;
            dataTable.Rows.Add(dr);
        }

        /// <summary>
        /// The names are copied into a list first because removing from Columns while enumerating
        /// it directly would throw. A column is removed when every row is DBNull in it; with zero
        /// rows All returns true, so an empty table loses every column.
        /// </summary>
        internal static void DeleteUnusedDataTableColumns(DataTable dataTable)
        {
            foreach (var columnName in dataTable.Columns.Cast<DataColumn>().Select(dc => dc.ColumnName).ToList())
            {
                if (dataTable.AsEnumerable().All(dr => dr.IsNull(columnName)))
                {
                    dataTable.Columns.Remove(columnName);
                }
            }
        }

        /// <summary>
        /// Sort follows the column's type, which is string for every table built here. ToTable
        /// copies the sorted view into a new table, so the input table keeps its order.
        /// </summary>
        internal static DataTable SortDataTableByColumnName(DataTable dataTable, string columnName)
        {
            var dataView = new DataView(dataTable) {Sort = columnName + " ASC"};
            return dataView.ToTable();
        }

        /// <summary>
        /// DateTime.Parse reads the input with the current culture and throws on text it cannot
        /// parse. The output is day without a leading zero, a period, the full English month name,
        /// a four-digit year and 24-hour time.
        /// </summary>
        internal static string GetFormattedDateTime(string value)
        {
            return DateTime.Parse(value).ToString("d. MMMM yyyy HH:mm", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// One row per project property, in list order; if the project has no properties, both
        /// columns are removed.
        /// </summary>
        internal static DataTable GetDataTableOfProjectProperties(TestProject project)
        {
            var dataTable = CreatePropertyGridDataTable();
            dataTable.TableName = "Properties";

            foreach (var property in project.ListOfProperties)
            {
                AddPropertiesGridRecord(dataTable, property.Name, property.Value);
            }

            DeleteUnusedDataTableColumns(dataTable);

            return dataTable;
        }

        /// <summary>
        /// Builds summary rows for the Statistics grid; the level argument decides only whether the
        /// suite-count row is added.
        /// </summary>
        internal static DataTable GetDataTableOfStatistics(TestProject project, string category, string status,
            string level)
        {
            var dataTable = CreatePropertyGridDataTable();
            dataTable.TableName = "Statistics";

            var testCases = 0;
            var passed = 0;
            var skipped = 0;
            var inconclusive = 0;
            var failed = 0;
            foreach (var ts in project.ListOfTestSuites)
            {
                // A non-empty category must match the suite's Category exactly.
                if (!string.IsNullOrEmpty(category) && ts.Category != category) continue;

                // An empty status counts every suite in the category; otherwise the suite's Result
                // must equal status exactly.
                if (string.IsNullOrEmpty(status) || ts.Result == status)
                {
                    passed += ts.GetNumberOfPassedTests();
                    skipped += ts.GetNumberOfSkippedTests();
                    inconclusive += ts.GetNumberOfInconclusiveTests();
                    failed += ts.GetNumberOfFailedTests();

                    // Counts matching suites, not single cases. For example, two matching suites
                    // with passed 3 and 1 and failed 0 and 2 give testCases 2, passed 4, failed 2
                    // and total 6.
                    testCases++;
                }
            }
            var total = passed + skipped + inconclusive + failed;

            if (string.IsNullOrEmpty(level))
            {
                // Counts the categories of the whole project, ignoring the category and status
                // filters.
                AddPropertyGridRecord(dataTable, "Number Of Testsuites", project.CreateListOfCategories().Count());
            }
            AddPropertyGridRecord(dataTable, "Number Of Testcases", testCases);
            AddPropertyGridRecord(dataTable, "Number Of Failed Tests", failed);
            AddPropertyGridRecord(dataTable, "Number Of Inconclusive Tests", inconclusive);
            AddPropertyGridRecord(dataTable, "Number Of Skipped Tests", skipped);
            AddPropertyGridRecord(dataTable, "Number Of Passed Tests", passed);
            AddPropertyGridRecord(dataTable, "Number Of Tests", total);

            DeleteUnusedDataTableColumns(dataTable);

            return dataTable;
        }

        /// <summary>
        /// Each row is added only when its source value is non-empty, and the rows appear in the
        /// order of these checks.
        /// </summary>
        internal static DataTable GetDataTableOfTestCaseSetup(string application, TestSuite suite)
        {
            
            var dataTable = CreatePropertyGridDataTable();
            dataTable.TableName = "Setup";

            if (!string.IsNullOrEmpty(application))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Project.ToString(), application);
            }
            if (!string.IsNullOrEmpty(suite.Id))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Id.ToString(), suite.Id);
            }
            if (!string.IsNullOrEmpty(suite.Category))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Testsuite.ToString(), suite.Category);
            }
            if (!string.IsNullOrEmpty(suite.Name))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Name.ToString(), suite.Name);
            }
            if (!string.IsNullOrEmpty(suite.Description))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Description.ToString(), suite.Description);
            }
            if (!string.IsNullOrEmpty(suite.Output))
            {
                // The same Output string is shown as Steps and then searched for media file names
                // below.
                AddPropertiesGridRecord(dataTable, NUnitColumns.Steps.ToString(), suite.Output);
            }
            if (!string.IsNullOrEmpty(suite.Output))
            {
                // The value is the bare file name built from the suite name. For example, Name
                // "Login" with "Login.png" somewhere in Output adds a Picture row "Login.png". If
                // Name is null or empty, the search string is just the extension.
                if (suite.Output.Contains(suite.Name + ".png"))
                {
                    AddPropertiesGridRecord(dataTable, NUnitColumns.Picture.ToString(), suite.Name + ".png");
                }
                if (suite.Output.Contains(suite.Name + ".wmv"))
                {
                    AddPropertiesGridRecord(dataTable, NUnitColumns.Video.ToString(), suite.Name + ".wmv");
                }
            }
            if (!string.IsNullOrEmpty(suite.StackTrace))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Stacktrace.ToString(), suite.StackTrace);
            }
            if (!string.IsNullOrEmpty(suite.Message))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Message.ToString(), suite.Message);
            }
            if (!string.IsNullOrEmpty(suite.Date))
            {
                // Date and Time are joined with a space before parsing, and the check covers only
                // Date.
                var date = GetFormattedDateTime(suite.Date + " " + suite.Time);
                AddPropertiesGridRecord(dataTable, NUnitColumns.Date.ToString(), date);
            }
            if (!string.IsNullOrEmpty(suite.Result))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Status.ToString(), suite.Result);
            }

            DeleteUnusedDataTableColumns(dataTable);

            return dataTable;
        }

        /// <summary>
        /// Same pattern as the suite setup, but for one case and with no date row.
        /// </summary>
        internal static DataTable GetDataTableOfTestCaseTest(TestCase testCase)
        {
            var dataTable = CreatePropertyGridDataTable();
            dataTable.TableName = "Test";

            if (!string.IsNullOrEmpty(testCase.Name))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Name.ToString(), testCase.Name);
            }
            if (!string.IsNullOrEmpty(testCase.Output))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Steps.ToString(), testCase.Output);
            }
            if (!string.IsNullOrEmpty(testCase.StackTrace))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Stacktrace.ToString(), testCase.StackTrace);
            }
            if (!string.IsNullOrEmpty(testCase.Message))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Message.ToString(), testCase.Message);
            }
            if (!string.IsNullOrEmpty(testCase.Result))
            {
                AddPropertiesGridRecord(dataTable, NUnitColumns.Status.ToString(), testCase.Result);
            }

            DeleteUnusedDataTableColumns(dataTable);

            return dataTable;
        }

        /// <summary>
        /// Builds one row per category rather than per suite, summing the counts of all suites in
        /// that category.
        /// </summary>
        internal static DataTable GetDataTableOfTestSuites(TestProject project, string _category, string status)
        {
            var categories = project.CreateListOfCategories();

            var dataTable = CreateDataGridDataTable();
            dataTable.TableName = "Test Suites";

            var index = 0;
            foreach (var category in categories)
            {
                // This filter is a substring match, unlike the exact match used elsewhere: the
                // filter "Web" keeps both "Web" and "WebApi".
                if (!(string.IsNullOrEmpty(_category) || category.Contains(_category))) continue;

                var date = "";
                var passed = 0;
                var skipped = 0;
                var inconclusive = 0;
                var failed = 0;
                var testSuites = 0;
                foreach (var ts in project.ListOfTestSuites)
                {
                    if (ts.Category != category) continue;

                    // The date is overwritten on each matching suite, so the row shows the date of
                    // the last suite in list order.
                    date = GetFormattedDateTime(ts.Date + " " + ts.Time);
                    passed += ts.GetNumberOfPassedTests();
                    skipped += ts.GetNumberOfSkippedTests();
                    inconclusive += ts.GetNumberOfInconclusiveTests();
                    failed += ts.GetNumberOfFailedTests();

                    testSuites++;                    
                }

                var total = passed + skipped + inconclusive + failed;
                // Only Passed or Failed is possible here: one failed test marks the whole category
                // Failed, while inconclusive or skipped tests alone still leave it Passed.
                var overallStatus = NUnitResults.Passed.ToString();
                if (failed > 0) overallStatus = NUnitResults.Failed.ToString();

                // The status filter is applied after grouping, to the derived status, not to each
                // suite's Result.
                if (string.IsNullOrEmpty(status) || overallStatus == status)
                {
                    // The index rises only for emitted rows, so No runs 1 to n with no gaps.
                    index++;
                    AddDataGridRecordAsTestSuite(dataTable, index, null, category, testSuites, passed, skipped, inconclusive, failed, total, date, overallStatus);
                }
            }

            DeleteUnusedDataTableColumns(dataTable);
            // The Name column can already be gone when no row was added; the indexer returns null
            // for a missing name, so without this check the Caption assignment would throw.
            if (dataTable.Columns.Contains(NUnitColumns.Name.ToString()))
            {
                // Only the caption changes; the column is still addressed as Name.
                dataTable.Columns[NUnitColumns.Name.ToString()].Caption = NUnitColumns.Testsuite.ToString();
                // Commits the added rows so their RowState becomes Unchanged.
                dataTable.AcceptChanges();
            }

            return dataTable;
        }

        /// <summary>
        /// Builds one row per suite with that suite's own counts.
        /// </summary>
        internal static DataTable GetDataTableOfTestCases(TestProject project, string category,
            string status)
        {
            var dataTable = CreateDataGridDataTable();
            dataTable.TableName = "Test Cases";

            var index = 0;
            foreach (var testSuite in project.ListOfTestSuites)
            {
                if (!(string.IsNullOrEmpty(category) || testSuite.Category == category)) continue;

                // ContainsTypeOfTests is asked first, then the explicit count checks below also
                // drop a suite whose count for the requested status is zero.
                if (!(string.IsNullOrEmpty(status) || testSuite.ContainsTypeOfTests(status))) continue;

                var date = GetFormattedDateTime(testSuite.Date + " " + testSuite.Time);
                var passed = testSuite.GetNumberOfPassedTests();
                var skipped = testSuite.GetNumberOfSkippedTests();
                var inconclusive = testSuite.GetNumberOfInconclusiveTests();
                var failed = testSuite.GetNumberOfFailedTests();
                var total = passed + skipped + inconclusive + failed;

                // Precedence is Failed, then Inconclusive, then Skipped, then Passed: failed 0,
                // inconclusive 2, skipped 1 gives Inconclusive.
                var testSuiteStatus = NUnitResults.Passed.ToString();
                if (failed > 0) testSuiteStatus = NUnitResults.Failed.ToString();
                else if (inconclusive > 0) testSuiteStatus = NUnitResults.Inconclusive.ToString();
                else if (skipped > 0) testSuiteStatus = NUnitResults.Skipped.ToString();

                // A Passed filter has no count check here and relies only on ContainsTypeOfTests.
                if (status == NUnitResults.Failed.ToString() && failed == 0) continue;

                if (status == NUnitResults.Inconclusive.ToString() && inconclusive == 0) continue;

                if (status == NUnitResults.Skipped.ToString() && skipped == 0) continue;

                index++;
                AddDataGridRecordAsTestCases(dataTable, index, testSuite.Id, testSuite.Name, testSuite.Category, passed,
                    skipped, inconclusive, failed, total, date, testSuiteStatus);
            }
            DeleteUnusedDataTableColumns(dataTable);
            if (dataTable.Columns.Contains(NUnitColumns.Name.ToString()))
            {
                dataTable.Columns[NUnitColumns.Name.ToString()].Caption = NUnitColumns.Testcase.ToString();
                dataTable.AcceptChanges();
            }

            return dataTable;
        }

        /// <summary>
        /// Lists one row per test case, carrying the case's Message with its suite's Id and Name;
        /// the table name is the same as in GetDataTableOfTestCases.
        /// </summary>
        internal static DataTable GetDataTableOfTestCasesMessages(TestProject project, string category, string status)
        {
            var dataTable = CreateDataGridDataTable();
            dataTable.TableName = "Test Cases";

            var index = 0;
            foreach (var testSuite in project.ListOfTestSuites)
            {
                if (!(string.IsNullOrEmpty(category) || testSuite.Category == category)) continue;

                var date = GetFormattedDateTime(testSuite.Date + " " + testSuite.Time);

                foreach (var testCase in testSuite.ListOfTestCases)
                {
                    // Unlike the other methods, an empty status does not mean all: only cases
                    // whose Result equals status exactly are kept.
                    if (testCase.Result != status) continue;

                    index++;
                    AddDataGridRecordAsTestCases(dataTable, index, testSuite.Id, testSuite.Name, testCase.Message, date,
                        testCase.Result);
                }
            }
            DeleteUnusedDataTableColumns(dataTable);
            if (dataTable.Columns.Contains(NUnitColumns.Name.ToString()))
            {
                dataTable.Columns[NUnitColumns.Name.ToString()].Caption = NUnitColumns.Testcase.ToString();
                dataTable.AcceptChanges();
            }

            return dataTable;
        }

        /// <summary>
        /// Flattens every case of every suite into its own row; the Name caption is left unchanged
        /// here.
        /// </summary>
        internal static DataTable GetDataTableOfTests(TestProject project, string category,
            string status)
        {
            var dataTable = CreateDataGridDataTable();
            dataTable.TableName = "Tests";

            var index = 0;
            foreach (var testSuite in project.ListOfTestSuites)
            {
                foreach (var testCase in testSuite.ListOfTestCases)
                {
                    // The category filter reads the case's own Category, not the suite's.
                    if (!(string.IsNullOrEmpty(category) || testCase.Category == category)) continue;
                    
                    if (!(string.IsNullOrEmpty(status) || testCase.Result == status)) continue;                
                    
                    // The date is recomputed per case from the enclosing suite, so all rows of one
                    // suite share it.
                    var date = GetFormattedDateTime(testSuite.Date + " " + testSuite.Time);
                    index++;
                    AddDataGridRecordAsTests(dataTable, index, testSuite.Id, testCase.Name, testSuite.Category, testSuite.Name, date, testCase.Result);
                }
            }
            DeleteUnusedDataTableColumns(dataTable);
            
            return dataTable;
        }
    }
}
