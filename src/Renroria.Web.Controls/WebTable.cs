using System;
using System.Collections.Generic;
using System.Linq;
using OpenQA.Selenium;
using OpenQA.Selenium.Interactions;


namespace Renroria.Web.Controls
{

    /// <summary>
    /// The WebTable class encapsulates all the operations that can be performed on an HTML table element.
    /// </summary>

    public class WebTable : WebControl
    {
        public WebTable(IWebDriver driver, By locator)
            : base(driver, locator)
        {
            this.driver = driver;
            // One entry per control type, since ContainsClickablesPattern rejects unknown
            // types; links and buttons are what a record is activated through.
            clickablePatterns = Enum.GetNames(typeof(ControlTypes)).ToDictionary(name => name, name => new List<string>());
            clickablePatterns[ControlTypes.WebLink.ToString()].Add("a");
            clickablePatterns[ControlTypes.WebButton.ToString()].AddRange(new[] { "button", "input[@type='button']", "input[@type='submit']" });
        }


        /// <summary>
        /// Maps a ControlTypes member name to its registered XPath node tests. Every pattern in
        /// every list is used when locating a clickable element in a record.
        /// </summary>
        private readonly Dictionary<string, List<string>> clickablePatterns;

        private IWebDriver localDriver;

        ///<summary>
        ///The local driver for the page that this control is located on
        ///</summary>
        public IWebDriver driver
        {
            get
            {
                return localDriver;
            }
            private set
            {
                localDriver = value;
            }
        }

        #region Interactions

        /// <summary>
        /// Returns true if the value is in the given column
        /// </summary>
        /// <param name="columnIndex">The 1 based index of the column</param>
        /// <param name="value">The value to check for</param>
        public virtual bool ContainsRecord(int columnIndex, string value)
        {

            return (GetRecordElement(columnIndex, value) != null);

        }

        /// <summary>
        /// Returns true if the value is in the given 'column'
        /// </summary>
        /// <param name="header">The header name of the column to look in</param>
        /// <param name="value">The value to look for</param>
        public virtual bool ContainsRecord(string header, string value)
        {

            // An unknown header gives -1, which produces a td[-1] predicate that matches nothing,
            // so the result is false.
            var columnIndex = GetColumnIndex(header);
            return ContainsRecord(columnIndex, value);

        }

        /// <summary>
        /// Interaction that will activate a certain record by clicking a clickable element contained in that record. The Clickable elements can be specified by adding clickable patterns to the particular context.
        /// </summary>
        /// <param name="column">The 1 based index of the column</param>
        /// <param name="row">The row within that column</param>
        public virtual void ActivateRecord(int column, int row)
        {

            var element = GetRecordElement(column, row);
            var activeElement = GetClickableRecord(element);

            // A record that cannot be found and a record with no clickable element both end here,
            // because GetClickableRecord returns null for a null record.
            if (activeElement != null)
            {
                new Actions(Driver)
                   .MoveToElement(activeElement)
                   .Click()
                   .Build()
                   .Perform();
            }
            else
            {
                throw  new KeyNotFoundException($"There were no clickable elements in column: {column}, row: {row}");
            }

        }

        /// <summary>
        /// Activates a record contained under a particular header
        /// </summary>
        /// <param name="header">The header to look under</param>
        /// <param name="row">The row within that column</param>
        public virtual void ActivateRecord(string header, int row)
        {

            var columnIndex = GetColumnIndex(header);
            ActivateRecord(columnIndex, row);

        }

        /// <summary>
        /// Activates a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The 1 based index of the column that contains the column Key</param>
        /// <param name="value">The value to match on in that column</param>
        /// <param name="valueCol">The 1 based index of the column that contains the record value.  If left to default, the clickable element in that row will get activated</param>
        public virtual void ActivateRecord(int keyCol, string value, int valueCol = -1)
        {

            var element = GetRecordElement(keyCol, value, valueCol);
            var activeElement = GetClickableRecord(element);

            if (activeElement != null)
            {
                new Actions(Driver)
                   .MoveToElement(activeElement)
                   .Click()
                   .Build()
                   .Perform();
            }
            else
            {
                // The message reports the value column when one was given, otherwise the key
                // column.
                throw new KeyNotFoundException($"There was no clickable element at record: {value} in column: {(valueCol != -1 ? valueCol : keyCol )}");
            }

        }

        /// <summary>
        /// Activates a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The header of the column that contains the column Key</param>
        /// <param name="value">The value to match on in that column</param>
        /// <param name="valueCol">The header of the column that contains the record value.  If left to default, the clickable element in that row will get activated</param>
        public virtual void ActivateRecord(string keyCol, string value, string valueCol = null)
        {

            var keyIndex = GetColumnIndex(keyCol);
            // A null or unknown value header becomes -1, which the int overload treats as "return
            // the key cell itself".
            var valueIndex = GetColumnIndex(valueCol);

            ActivateRecord(keyIndex, value, valueIndex);

        }

        /// <summary>
        /// Will select the record in a given column and row. By default the left mouse button is used, or use the boolean flag for a right click.
        /// </summary>
        /// <param name="column">The 1 based index of the column</param>
        /// <param name="row">The row in that column</param>
        /// <param name="rightClick">Use left or right mouse button</param>
        public virtual void SelectRecord(int column, int row, bool rightClick = false)
        {

            var element = GetRecordElement(column, row);

            // Unlike ActivateRecord, a missing record is ignored silently instead of raising an
            // error.
            if (element == null)
            {
                return;
            }

            if(rightClick)
            {
                new Actions(Driver)
                       .MoveToElement(element)
                       .ContextClick()
                       .Build()
                       .Perform();
            }
            else
            {
                new Actions(Driver)
                       .MoveToElement(element)
                       .Click()
                       .Build()
                       .Perform();
            }
            
        }

        /// <summary>
        ///Will select the record in a given column and row. By default the left mouse button is used, or use the boolean flag for a right click.
        /// </summary>
        /// <param name="header">The header of the column</param>
        /// <param name="row">The row in that column</param>
        /// <param name="rightClick">Use left or right mouse button</param>
        public virtual void SelectRecord(string header, int row, bool rightClick = false)
        {

            var columnIndex = GetColumnIndex(header);
            SelectRecord(columnIndex, row, rightClick);

        }

        /// <summary>
        /// Selects a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The 1 based index of the column that contains the column Key</param>
        /// <param name="value">The value to match on in that column</param>
        /// <param name="valueCol">The 1 based index of the column that contains the record value.  If left to default, the clickable element in that row will get activated</param>        
        /// <param name="rightClick">Use left or right mouse button</param>
        public virtual void SelectRecord(int keyCol, string value, int valueCol = -1, bool rightClick = false)
        {

            var element = GetRecordElement(keyCol, value, valueCol);

            if (element == null)
            {
                return;
            }

            if (rightClick)
            {
                new Actions(Driver)
                       .MoveToElement(element)
                       .ContextClick()
                       .Build()
                       .Perform();
            }
            else
            {
                new Actions(Driver)
                       .MoveToElement(element)
                       .Click()
                       .Build()
                       .Perform();
            }

        }

        /// <summary>
        /// Selects a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The header of the column that contains the record key</param>
        /// <param name="value">The value to match on you are looking for within that column</param>
        /// <param name="valueCol">The header of the column that contains the record value.  If left to default, the clickable element in that row will get activated</param>   
        /// <param name="rightClick">Use left or right mouse button</param>
        public virtual void SelectRecord(string keyCol, string value, string valueCol = null, bool rightClick = false)
        {

            var keyIndex = GetColumnIndex(keyCol);
            var valueIndex = GetColumnIndex(valueCol);
            SelectRecord(keyIndex, value, valueIndex, rightClick);

        }

        /// <summary>
        /// This will select a header in the table by the header name. Assumes that the header text is within the header element or within the DOM structure that can be found by ((.//th)/XPath).
        /// </summary>
        /// <param name="header">The header of the column</param>
        public virtual void SelectHeader(string header)
        {

            var columnIndex = GetColumnIndex(header);
            SelectHeader(columnIndex);

        }

        /// <summary>
        /// This will select a header in the table by the 1 based index of the column.  Assumes that the header text is within the header element or within the DOM structure that can be found by (( .//th)/XPath).
        /// </summary>
        /// <param name="index">The 1 based index of the column</param>
        public virtual void SelectHeader(int index)
        {

            var listHeaders = GetListOfHeaders();
            // A null list means the table has no thead. An index outside 1 to the header count
            // throws from the list indexer instead.
            if (listHeaders != null)
            {
                new Actions(Driver)
                      .MoveToElement(listHeaders[index - 1])
                      .Click()
                      .Build()
                      .Perform();
            }
            else
            {
                throw new ArgumentException("There is no header in this table");
            }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Gets a record based on the column and the row
        /// </summary>
        /// <param name="column">The 1 based index of the column</param>
        /// <param name="row">The row located in that column</param>
        public virtual IWebElement GetRecordElement(int column, int row)
        {

            var tbodyElement = GetTableBody();
            try
            {
                // Row and column are spliced straight into XPath positional predicates, so both
                // are 1 based. The descendant axis means nested tables inside the tbody can also
                // match. If the tbody is missing, tbodyElement is null and so is the record.
                var record = tbodyElement?.FindElement(By.XPath($".//tr[{row}]//td[{column}]"));
                return record;
            }
            catch (NoSuchElementException ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a record based on the header name and the row
        /// </summary>
        /// <param name="header">The header of the column you are looking under</param>
        /// <param name="row">The row located in that column</param>
        public virtual IWebElement GetRecordElement(string header, int row)
        {

            var columnIndex = GetColumnIndex(header);
            return GetRecordElement(columnIndex, row);

        }

        /// <summary>
        /// Gets a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The 1 based index of the column that contains the column Key</param>
        /// <param name="value">The value to match on that column</param>
        /// <param name="valueCol">The 1 based index of the column that contains the record value.  If left to default, the record line in that line will get returned</param>
        public virtual IWebElement GetRecordElement(int keyCol, string value, int valueCol = -1)
        {

            var tbodyElement = GetTableBody();

            try
            {
                // With a value column, the row whose key cell matches is found first, and then the
                // cell at valueCol inside that row. Without one, the matching key cell itself is
                // returned. normalize-space ignores leading, trailing and repeated whitespace on
                // the cell side only; the value is compared as given.
                if (valueCol != -1)
                {
                    return tbodyElement?
                        .FindElement(By.XPath($".//tr[child::td[{keyCol}][normalize-space()={ToXPathLiteral(value)}]]"))
                        .FindElement(By.XPath($".//td[{valueCol}]"));
                }
                else
                {
                    return
                         tbodyElement?.FindElement(By.XPath($".//td[{keyCol}][normalize-space()={ToXPathLiteral(value)}]"));
                }

            }
            catch (NoSuchElementException noSuchEx)
            {
                //Do Nothing
            }

            return null;

        }

        /// <summary>
        /// Gets a record based on a key value pair i.e. First Name > John, or First Name > John > Age 25
        /// </summary>
        /// <param name="keyCol">The header of the column that contains the column Key</param>
        /// <param name="value">The value to match on within that column</param>
        /// <param name="valueCol">The header of the column that contains the record value.  If left to default, the record line in that line will get returned</param>
        public virtual IWebElement GetRecordElement(string keyCol, string value, string valueCol = null)
        {

            var keyIndex = GetColumnIndex(keyCol);
            var valueIndex = GetColumnIndex(valueCol);
            return GetRecordElement(keyIndex, value, valueIndex);
        }


        /// <summary>
        /// Gets the trimmed text of a record based on the index of the column and the row.
        /// </summary>
        /// <param name="column">The 1 based index of the column</param>
        /// <param name="row">The row located in that column</param>
        public virtual string GetRecordText(int column, int row)
        {

            var elem = GetRecordElement(column, row);
            return elem?.Text;

        }

        /// <summary>
        /// Gets the trimmed text of a record based on the column name and the row.
        /// </summary>
        /// <param name="header">The header of the column to look under</param>
        /// <param name="row">The row located in that column</param>
        public virtual string GetRecordText(string header, int row)
        {

            var columnIndex = GetColumnIndex(header);
            return GetRecordText(columnIndex, row);

        }

        /// <summary>
        /// Gets a record text based on a key, value.  This is the same as FirstName, John or FirstName > John > Age > 30, the difference being the value match is being done via text so XPath can directly find on text selector.
        /// </summary>
        /// <param name="keyCol">The 1 based index of the column that contains the key</param>
        /// <param name="value">The value that matches said key</param>
        /// <param name="valueCol">The 1 based index of the column that contains the value associated with the key.  If this is -1, only the key will be matched for and searching will stop.</param>
        public virtual string GetRecordText(int keyCol, string value, int valueCol)
        {

            var elem = GetRecordElement(keyCol, value, valueCol);
            return elem?.Text;

        }

        /// <summary>
        /// Gets a record text based on a key, value.  This is the same as FirstName, John or FirstName > John > Age > 30, the difference being the value match is being done via text so XPath can directly find on text selector.
        /// </summary>
        /// <param name="keyCol">The name of the column that contains the key</param>
        /// <param name="value">The value that matches said key</param>
        /// <param name="valueCol">The name of the column that contains the value associated with the key.  If this is left null it, only the key will be matched for and searching will stop.</param>
        public virtual string GetRecordText(string keyCol, string value, string valueCol)
        {

            var keyIndex = GetColumnIndex(keyCol);
            var valueIndex = GetColumnIndex(valueCol);
            return GetRecordText(keyIndex, value, valueIndex);

        }

        /// <summary>
        /// Returns a list of header elements, this assumes that the markup contains at least a .//thead element that is parent to the .//th element
        /// </summary>
        public virtual List<IWebElement> GetListOfHeaders()
        {

            try
            {
                var theadElement = FindElement(By.XPath($".//thead"));
                // Only th elements under the first thead are counted. A table whose headers sit in
                // the first tbody row is treated as having no headers.
                return theadElement?.FindElements(By.XPath($".//th")).ToList();
            }
            catch (NoSuchElementException ex)
            {
                return null;
            }

        }

        /// <summary>
        /// Gets the element that contains all the returned table records
        /// </summary>
        public virtual IWebElement GetTableBody()
        {

            try
            {
                return FindElement(By.XPath(".//tbody"));
            }
            catch (NoSuchElementException ex)
            {
                return null;
            }

        }

        /// <summary>
        /// Gets all the records within the table
        /// </summary>
        public virtual List<IWebElement> GetListOfRecords()
        {

            var tbody = GetTableBody();
            // tr is looked up by tag name across all descendants, so rows of nested tables are
            // counted too.
            return tbody?.FindElements(By.TagName("tr")).ToList();

        }

        /// <summary>
        /// Gets the number of columns in the table. This will first check the header list, it there is non present it will check the td elements contained in the first tr element in the tbody.  If there are no columns and rows, then it will return zero.
        /// </summary>
        public virtual int GetNumberOfColumns()
        {

            var listHeaders = GetListOfHeaders();
            // The header count takes priority. A thead with no th cells therefore reports zero
            // columns without falling back to the rows.
            if (listHeaders != null)
            {
                return listHeaders.Count;
            }
            else
            {
                var listOfRecords = GetListOfRecords();
                if (listOfRecords != null && listOfRecords.Count > 0)
                {
                    //Obtains the number of columns from the first row
                    return listOfRecords.First().FindElements(By.TagName("td")).Count;
                }
            }

            return 0;

        }

        /// <summary>
        /// This will return the number of rows that appear in the tbody element. If there are none, it will return zero. 
        /// </summary>
        public virtual int GetNumberOfRows()
        {

            var listRecords = GetListOfRecords();
            // A missing tbody reports zero rows, the same as an empty one.
            if (listRecords != null)
            {
                return listRecords.Count;
            }

            return 0;
        }

        /// <summary>
        /// Adds a pattern of match against all clickable controls.  For example you may want to add a hyperlink as a clickable control, with the control name hyperlink.  From there all the web tables will automatically look in situations where ActivateRecord is being used for the hyperlink control name that has an element that resembles the hyperlink markup.
        /// </summary>
        public void AddClickablesPattern(ControlTypes name, string value)
        {

            // An empty or null pattern is ignored rather than rejected.
            if (string.IsNullOrEmpty(value))
            {
                return;
            }

            //Cannot Start With Dots and slashes
            if (System.Text.RegularExpressions.Regex.IsMatch(value, @"^\.?\/{1,2}"))
            {
                throw new ArgumentException("The pattern cannot start with dots or slashes", value);
            }

            // Duplicates are skipped, so each pattern appears once per control type. An
            // unregistered control type makes the check throw KeyNotFoundException before anything
            // is added.
            if (!ContainsClickablesPattern(name, value))
            {
                clickablePatterns[name.ToString()].Add(value);
            }

        }

        /// <summary>
        /// Checks to see if a clickable pattern is already registered with a given control name and the pattern (XPath or CSS)
        /// </summary>
        public bool ContainsClickablesPattern(ControlTypes name, string value)
        {

            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            // Only control types already present as keys in clickablePatterns are accepted. The
            // key is the enum member name.
            if (clickablePatterns.ContainsKey(name.ToString()))
            {
                return clickablePatterns[name.ToString()].Contains(value);
            }

            throw new KeyNotFoundException($"The control name: {name} was not a clickable control");
        }

        /// <summary>
        /// Gets the 1 based index of the column with the given header text, or the header parsed as a number, or -1 if neither applies
        /// </summary>
        /// <param name="header">The header text or the 1 based index as text</param>
        protected internal virtual int GetColumnIndex(string header)
        {

            // Header text is matched exactly against the header element's rendered text, with no
            // trimming and no case folding. The first matching header wins.
            var listHeaders = GetListOfHeaders();
            int columnIndex;

            if (listHeaders != null)
            {
                for (columnIndex = 0; columnIndex < listHeaders.Count; columnIndex++)
                {
                    if (listHeaders[columnIndex].Text == header)
                    {
                        return columnIndex + 1;
                    }
                }
            }

            // A header that matches no header text but parses as an integer is used as the index
            // itself, so "3" selects the third column when no header reads "3". A null header
            // fails the parse and gives -1. That is why the string overloads can pass a null
            // valueCol through as the -1 "no value column" marker.
            if (int.TryParse(header, out columnIndex))
            {
                return columnIndex;
            }

            return -1;

        }

        /// <summary>
        /// Finds the first element within the record that matches any of the registered clickable patterns
        /// </summary>
        /// <param name="record">The record element to search in</param>
        protected internal virtual IWebElement GetClickableRecord(IWebElement record)
        {

            var selfPatterns = clickablePatterns
                .SelectMany(pair => pair.Value)
                .Select(pattern => "self::" + pattern);
            var condition = string.Join(" or ", selfPatterns);

            if (record == null || string.IsNullOrEmpty(condition))
            {
                return null;
            }

            try
            {
                return record.FindElement(By.XPath($".//*[{condition}]"));
            }
            catch (NoSuchElementException ex)
            {
                return null;
            }

        }

        /// <summary>
        /// Builds an XPath 1.0 string literal for any input, since XPath has no escape character
        /// inside quotes. Text without a single quote goes in single quotes, text without a double
        /// quote goes in double quotes. Text with both is split on each single quote and rejoined
        /// with concat, so O'Neil "Jr" becomes concat('O', "'", 'Neil "Jr"').
        /// </summary>
        private static string ToXPathLiteral(string value)
        {

            // A null value turns into the empty literal, so the lookup matches only cells whose
            // normalized text is empty.
            if (value == null)
            {
                return "''";
            }

            if (!value.Contains("'"))
            {
                return "'" + value + "'";
            }

            if (!value.Contains("\""))
            {
                return "\"" + value + "\"";
            }

            return "concat('" + value.Replace("'", "', \"'\", '") + "')";

        }


        #endregion
    }
}
