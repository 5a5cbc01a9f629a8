/*
 * Builds a navigation tree of the repository and renders it as nested HTML lists.
 * GenerateSiteMapStructure places menus and components under a synthetic root and hangs each link
 * target under the first item that points to it. It then expands pages by their own control
 * targets, pass after pass, until nothing new appears, and gathers the unplaced pages under an
 * Orphan Pages node. A shared dictionary of placed names keeps each target in a single place in
 * the tree. GenerateSiteMapCodeLines and its recursive helper walk the finished tree into list
 * markup.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Renroria.Web.ObjectRepositoryReport
{
  public class GenericObjectRepositoryReportSiteMap
  {
    public static List<string> GenerateSiteMapCodeLines(Web.ObjectRepository.GenericObjectRepository objectRepository)
    {
      if (objectRepository == null)
        throw new ArgumentException(string.Format("ObjectRepository must have a value..."));

      List<string> listOfLines = new List<string>();

      // The synthetic Root node is not printed; each of its children opens a separate top-level
      // list.
      foreach (TreeNode root in GenerateSiteMapStructure(objectRepository).ListOfNodes)
      {
        listOfLines.Add(string.Format("<ul class='Tree'>"));

        listOfLines.Add(string.Format("<li>{0}</li>", root.Name));
        listOfLines.AddRange(GenerateSiteMapListItemCodeLines(root));

        listOfLines.Add(string.Format("</ul>"));
      }

      return listOfLines;
    }

    /// <summary>
    /// Emits nothing for a childless node. Otherwise it emits one nested list whose items are the
    /// children, with each child's own nested list placed right after that child's item, recursing
    /// to any depth.
    /// </summary>
    internal static List<string> GenerateSiteMapListItemCodeLines(TreeNode node)
    {
      List<string> listOfLines = new List<string>();

      if (node.ListOfNodes.Count > 0)
      {
        listOfLines.Add(string.Format("<ul class='Tree'>"));

        foreach (TreeNode childNode in node.ListOfNodes)
        {
          listOfLines.Add(string.Format("<li>{0}</li>", childNode.Name));
          listOfLines.AddRange(GenerateSiteMapListItemCodeLines(childNode));
        }

        listOfLines.Add(string.Format("</ul>"));
      }
      return listOfLines;
    }


    // This is a general work-method
    internal static TreeNode GenerateSiteMapStructure(Web.ObjectRepository.GenericObjectRepository objectRepository)
    {
      // Used as a set: keys are names already placed in the tree, and values are never read. The
      // first placement wins, so menus claim shared targets before components do, and within a
      // menu the method targets come before the control targets.
      Dictionary<string, string> mapOfUsedPages = new Dictionary<string, string>();

      TreeNode rootNode = new TreeNode("Root");

      foreach (Web.ObjectRepository.ObjectRepositoryMenu menu in objectRepository.GetListOfMenus())
      {
        TreeNode menuNode = new TreeNode(menu.Name);
        rootNode.AddNode(menuNode);

        foreach (Web.ObjectRepository.ObjectRepositoryMenuMethod menuMethod in menu.ListOfMenuMethods)
          if (!string.IsNullOrEmpty(menuMethod.Target))
            if (mapOfUsedPages.ContainsKey(menuMethod.Target) == false)
            {
              TreeNode pageNode = new TreeNode(menuMethod.Target);
              mapOfUsedPages.Add(menuMethod.Target, "");
              menuNode.AddNode(pageNode);
            }

        foreach (Web.ObjectRepository.ObjectRepositoryControl control in menu.ListOfControls)
          if (!string.IsNullOrEmpty(control.Target))
            if (mapOfUsedPages.ContainsKey(control.Target) == false)
            {
              TreeNode pageNode = new TreeNode(control.Target);
              mapOfUsedPages.Add(control.Target, "");
              menuNode.AddNode(pageNode);
            }
      }

      foreach (Web.ObjectRepository.ObjectRepositoryComponent component in objectRepository.GetListOfComponents())
      {
        TreeNode componentNode = new TreeNode(component.Name);
        rootNode.AddNode(componentNode);

        foreach (Web.ObjectRepository.ObjectRepositoryControl control in component.ListOfControls)
          if (!string.IsNullOrEmpty(control.Target))
            if (mapOfUsedPages.ContainsKey(control.Target) == false)
            {
              TreeNode pageNode = new TreeNode(control.Target);
              mapOfUsedPages.Add(control.Target, "");
              componentNode.AddNode(pageNode);
            }
      }

      // If the objectRepository does not have any menu, but only pages...
      if (objectRepository.GetListOfMenus().Count == 0)
      {
        // With no menus, only the first listed page becomes a top-level starting point. That
        // happens only if its name is non-empty and no component has already linked to it. Other
        // pages are reached through the expansion below or end up as orphans.
        if (objectRepository.GetListOfPages().Count > 0)
        {
          Web.ObjectRepository.ObjectRepositoryPage firstPage = objectRepository.GetListOfPages().First();
          if (!string.IsNullOrEmpty(firstPage.Name))
            if (mapOfUsedPages.ContainsKey(firstPage.Name) == false)
            {
              TreeNode pageNode = new TreeNode(firstPage.Name);
              mapOfUsedPages.Add(firstPage.Name, "");
              rootNode.AddNode(pageNode);
            }
        }
      }

      // Repeats passes over the current terminal nodes until a pass adds nothing. A node whose
      // name matches no page adds nothing, and each added target is recorded in the map, so no
      // target is added twice and the loop ends. Example: Home links to List and List links to
      // Detail. One pass adds List under Home, a later pass adds Detail under List, and a pass
      // that adds nothing stops the loop.
      bool repeat = true;
      while (repeat)
      {
        repeat = false;
        foreach (TreeNode terminalNode in rootNode.GetTerminalNodes())
          if (GetLinkedPages(objectRepository, mapOfUsedPages, terminalNode, terminalNode.Name) == true)
            repeat = true;
      }


      {
        // Orphan Pages is added only when fewer pages were placed than there are pages. Only
        // placed names that are page names count toward that total.
        if (mapOfUsedPages.Keys.Count(objectRepository.IsPageAdded) < objectRepository.GetListOfPages().Count)
        {
          // This node is added after the expansion has finished, so links from orphan pages are
          // not followed. Pages with a null name are skipped.
          TreeNode orphanPagesNode = new TreeNode("Orphan Pages");
          rootNode.AddNode(orphanPagesNode);

          foreach (Web.ObjectRepository.ObjectRepositoryPage orphanPage in objectRepository.GetListOfPages())
            if (orphanPage.Name != null)
              if (mapOfUsedPages.ContainsKey(orphanPage.Name) == false)
                orphanPagesNode.AddNode(new TreeNode(orphanPage.Name));
        }
      }

      return rootNode;
    }

    /// <summary>
    /// Finds the first page whose name equals the node's name and hangs each of its control targets
    /// under the node. It skips empty targets, links back to the page itself, and names already
    /// placed. It returns true when at least one child was added, which keeps the expansion loop
    /// running.
    /// </summary>
    internal static bool GetLinkedPages(Web.ObjectRepository.GenericObjectRepository objectRepository, Dictionary<string, string> mapOfUsedPages, TreeNode node, string xname)
    {
      bool valueReturned = false;

      Web.ObjectRepository.ObjectRepositoryPage page = objectRepository.GetListOfPages().FirstOrDefault(c => c.Name == node.Name);

      if (page != null)
      {
        foreach (Web.ObjectRepository.ObjectRepositoryControl control in page.ListOfControls)
          if (!string.IsNullOrEmpty(control.Target))
            if (control.Target != page.Name)
              if (mapOfUsedPages.ContainsKey(control.Target) == false)
              {
                mapOfUsedPages.Add(control.Target, "");
                node.AddNode(new TreeNode(control.Target));
                valueReturned = true;
              }
      }
      return valueReturned;
    }
  }
}
