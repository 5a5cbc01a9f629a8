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

    /// <summary>
    /// Pane types of the spider configuration, as the codes SpiderConfigurationPaneControl.Type
    /// holds: 0 menu, 1 component, 2 page, 3 ignored.
    /// </summary>
    internal static class ControlType
    {
        /// <summary>
        /// A pane with no role of its own: plain page content.
        /// </summary>
        internal const int None = 2;
    }
}
