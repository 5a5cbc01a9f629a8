#region Information
// Class:   FenleLia.Utilities.NunitConsoleRunConfiguration
#endregion
namespace FenleLia.Utilities
{
    #region Using directives
    #endregion

    /// <summary>
    /// A class for handling the run configuration used to run a Nunit test.
    /// </summary>
    public class NunitConsoleRunConfiguration
    {
        #region Enumerations
        /// <summary>
        /// An enumeration for the options the nunit-console program.
        /// </summary>
        public enum NunitOptions
        {
            /// <summary>
            /// All tests in Project
            /// </summary>
            Project,

            /// <summary>
            /// Categories of tests
            /// </summary>
            Category,

            /// <summary>
            /// Classes of tests
            /// </summary>
            Class
        }
        #endregion

        #region Private fields
        /// <summary>
        /// Fields back the public properties below; nothing here validates them, RunNunitTest
        /// checks SourceFile, TestType and OutputFile.
        /// </summary>
        private string _SourceFile;
        private string _OutputFile;
        private string _ProjectConfiguration;
        /// <summary>
        /// Compared against the NunitOptions names as strings, so "Project", "Category" or "Class"
        /// must match exactly, case included.
        /// </summary>
        private string _TestType;
        /// <summary>
        /// Used as the category or class name in the where filter; ignored when TestType is
        /// "Project".
        /// </summary>
        private string _TestName;
        private string _BrowserType;
        private string _ApplicationUrl;
        /// <summary>
        /// Written to the batch file only when not null, so an empty string still sets the variable
        /// to nothing.
        /// </summary>
        private string _BrowserWindowSize;
        private bool _BrowserHeadless;
        private bool _Screenshots;
        private bool _PreservePassedScreenshots;
        /// <summary>
        /// When true the console run also gets the x86 option, besides setting the screencast
        /// variables.
        /// </summary>
        private bool _ScreenCasts;
        private bool _PreservePassedScreenCasts;
        private bool _Highlight;
        /// <summary>
        /// Written only when Highlight is true; zero or negative values pass through unchanged.
        /// </summary>
        private int _HighlightTimeOut;
        private bool _Delay;
        /// <summary>
        /// Written only when Delay is true; zero or negative values pass through unchanged.
        /// </summary>
        private int _DelayTimeOut;
        private bool _StatusMessages;
        #endregion

        #region Public properties

        /// <summary>
        /// Property to return/set the source file of the unit tests.
        /// </summary>
        public string SourceFile { get => _SourceFile; set => _SourceFile = value; }

        /// <summary>
        /// Property to return/set the output file from the run.
        /// </summary>
        public string OutputFile { get => _OutputFile; set => _OutputFile = value; }

        /// <summary>
        /// Property to return/set the test configuration of the test.
        /// </summary>
        public string ProjectConfiguration { get => _ProjectConfiguration; set => _ProjectConfiguration = value; }

        /// <summary>
        /// Property to return/set the type of test to be run.
        /// </summary>
        public string TestType { get => _TestType; set => _TestType = value; }

        /// <summary>
        /// Property to return/set the test to be run.
        /// </summary>
        public string TestName { get => _TestName; set => _TestName = value; }

        /// <summary>
        /// Property to return/set the url of the application that
        /// the unit tests are test.
        /// </summary>
        public string ApplicationUrl { get => _ApplicationUrl; set => _ApplicationUrl = value; }

        /// <summary>
        /// Property to return/set the browser type used to test the
        /// application.
        /// </summary>
        public string BrowserType { get => _BrowserType; set => _BrowserType = value; }

        /// <summary>
        /// Property to return/set the size of the browser window when
        /// not running as headless type.
        /// </summary>
        public string BrowserWindowSize { get => _BrowserWindowSize; set => _BrowserWindowSize = value; }

        /// <summary>
        /// Property to return/set the headless status of the browser.
        /// </summary>
        public bool BrowserHeadless { get => _BrowserHeadless; set => _BrowserHeadless = value; }
        
        /// <summary>
        /// Property to return/set the flag that enable/disable screenshots.
        /// </summary>
        public bool ScreenShots { get => _Screenshots; set => _Screenshots = value; }

        /// <summary>
        /// Property to return/set the flag that will keep sceenshot of test that pass.
        /// </summary>
        public bool ScreenShotsPreservePassed { get => _PreservePassedScreenshots; set => _PreservePassedScreenshots = value; }

        /// <summary>
        /// Property to return/set the flag that enables/disables screencasts.
        /// </summary>
        public bool ScreenCasts { get => _ScreenCasts; set => _ScreenCasts = value; }

        /// <summary>
        /// Property to return/set the flag that will keep screencasts of test that pass.
        /// </summary>
        public bool ScreenCastsPreservePassed { get => _PreservePassedScreenCasts; set => _PreservePassedScreenCasts = value; }

        /// <summary>
        /// Property to return/set the flag that enables highlights in the tests.
        /// </summary>
        public bool Highlight { get => _Highlight; set => _Highlight = value; }

        /// <summary>
        /// Property to return/set the highlight time out in the tests.
        /// </summary>
        public int HighlightTimeOut { get => _HighlightTimeOut; set => _HighlightTimeOut = value; }

        /// <summary>
        /// Property to return/set the flag that enables delays in the tests.
        /// </summary>
        public bool Delay { get => _Delay; set => _Delay = value; }
        
        /// <summary>
        /// Property to return/set the delay time out in the test.
        /// </summary>
        public int DelayTimeOut { get => _DelayTimeOut; set => _DelayTimeOut = value; }

        /// <summary>
        /// Property to return/set the flag to enable status messages.
        /// </summary>
        public bool StatusMessages { get => _StatusMessages; set => _StatusMessages = value; }

        #endregion
    }
}
