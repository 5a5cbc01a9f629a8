namespace Renroria.Logger
{
    /// <summary>
    /// Writes the steps of a generated page object or test to the test output, one line each, which
    /// the test report reads back.
    /// </summary>
    public interface ILogger
    {
        void Action(string message);
        void ActionFormat(string format, params object[] args);
        void Comment(string message);
        void Info(string message);
    }
}
