using System;

namespace Renroria.Web.Crawler
{
    /// <summary>
    /// Thrown when a wait of WebDriverUtilities does not see its condition in time.
    /// </summary>
    public class ExpectedConditionException : Exception
    {
        public ExpectedConditionException(string message)
            : base(message)
        {
        }
    }
}
