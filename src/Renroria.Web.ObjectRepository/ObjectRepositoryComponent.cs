using System;

namespace Renroria.Web.ObjectRepository
{
    /// <summary>
    /// A component is a container with no members of its own; the distinct type tells it apart from
    /// menus and the other containers.
    /// </summary>
    [Serializable]
    public class ObjectRepositoryComponent : ObjectRepositoryContainer
    {
    }
}
