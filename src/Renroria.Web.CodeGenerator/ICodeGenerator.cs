/*
 * Declares a single parameterless, void Execute method that implementing generators provide.
 */
namespace Renroria.Web.CodeGenerator
{
    public interface ICodeGenerator
    {
        void Execute();
    }
}
