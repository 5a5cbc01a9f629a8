/*
 * Turns the repository's menus, components and pages into rows of a three-column HTML table of
 * name, type and control count. An empty repository yields a table that holds only its heading
 * row.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Renroria.Web.ObjectRepositoryReport
{
  public class GenericObjectRepositoryReportPageObjects
  {
    public static List<string> GeneratePageObjectsCodeLines(Web.ObjectRepository.GenericObjectRepository objectRepository)
    {
      List<string> listOfLines = new List<string>();

      listOfLines.Add(string.Format("<table border=\"1\" cellpadding=\"3\">"));
      listOfLines.Add(string.Format("<thead>"));
      listOfLines.Add(string.Format("<tr class=\"table-active\"><th>{0}</th><th>{1}</th><th>{2}</th></tr>", "Name", "Type", "Number Of Controls"));
      listOfLines.Add(string.Format("</thead>"));

      listOfLines.Add(string.Format("<tbody>"));
      // Rows follow a fixed order: menus, then components, then pages, each in the order the
      // repository lists them. A menu's count adds its menu methods to its controls, so a menu
      // with 2 methods and 3 controls shows 5. Components and pages count controls only.
      foreach (Web.ObjectRepository.ObjectRepositoryMenu menu in objectRepository.GetListOfMenus())
        listOfLines.Add(string.Format("<tr><td>{0}</td><td>{1}</td><td align=\"right\">{2}</td></tr>", menu.Name, "Menu", (menu.ListOfMenuMethods.Count + menu.ListOfControls.Count).ToString()));
      foreach (Web.ObjectRepository.ObjectRepositoryComponent component in objectRepository.GetListOfComponents())
        listOfLines.Add(string.Format("<tr><td>{0}</td><td>{1}</td><td align=\"right\">{2}</td></tr>", component.Name, "Component", component.ListOfControls.Count.ToString()));
      foreach (Web.ObjectRepository.ObjectRepositoryPage page in objectRepository.GetListOfPages())
        listOfLines.Add(string.Format("<tr><td>{0}</td><td>{1}</td><td align=\"right\">{2}</td></tr>", page.Name, "Page", page.ListOfControls.Count.ToString()));
      listOfLines.Add(string.Format("</tbody>"));

      listOfLines.Add(string.Format("</table>"));

      return listOfLines;
    }
  }
}
