/*
 * Requires implementers to expose GetHashCode, which every object already provides.
 */
using System.Xml.Serialization;

namespace Renroria.Web.ObjectRepository
{
	public interface IObjectRepositoryElement
	{
		int GetHashCode();
	}
}
