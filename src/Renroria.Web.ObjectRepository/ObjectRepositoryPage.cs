using System;

namespace Renroria.Web.ObjectRepository
{
    /// <summary>
    /// A page is a container with no members of its own; the distinct type tells it apart from
    /// menus and the other containers.
    /// </summary>
    [Serializable]
    public class ObjectRepositoryPage : ObjectRepositoryContainer
    {
    }
}
