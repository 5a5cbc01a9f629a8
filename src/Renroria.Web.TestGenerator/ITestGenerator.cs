/*
 * Contract for a test generator, which runs through one parameterless Execute call.
 */
namespace Renroria.Web.TestGenerator
{
    public interface ITestGenerator
    {
        void Execute();
    }
}
