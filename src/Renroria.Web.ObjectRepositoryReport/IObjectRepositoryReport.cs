/*
 * Declares a report contract with one parameterless, void Execute operation.
 */
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.ObjectRepositoryReport
{
    public interface IObjectRepositoryReport
    {
        void Execute();
    }
}
