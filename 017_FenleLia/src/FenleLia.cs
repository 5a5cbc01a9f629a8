using System;

namespace FenleLia
{
    /// <summary>
    /// Its integer values are compared with the repositoryType argument of
    /// UpdateListViewByRepository, so reordering members changes which lists get shown.
    /// </summary>
    internal enum RepositoryTypes : Int32
    {
        Repository,
        Report,
        Menus,
        Components,
        Pages,
        Menu,
        Component,
        Page
    }

    internal enum SolutionTypes : Int32
    {
        Solution,
        Project,
        Folder,
        Class
    }

    internal enum TestTypes : Int32
    {
        Solution,
        Project,
        Category,
        Class,
        Results
    }
}
