/*
 * Produces a bulleted list of the repository's menu, component, page and control totals, each
 * taken directly from the repository's own counting methods. Both report builders use this list as
 * their statistics section.
 */
using System.Collections.Generic;

namespace Renroria.Web.ObjectRepositoryReport
{
  public class GenericObjectRepositoryReportStatistics
  {
    public static List<string> GenerateStatisticsCodeLines(Web.ObjectRepository.GenericObjectRepository objectRepository)
    {
      List<string> listOfLines = new List<string>();

      listOfLines.Add(string.Format("<ul class='List'>"));
      listOfLines.Add(string.Format("<li><b>Number of Menus:</b> {0}</li>", objectRepository.GetNumberOfMenus()));
      listOfLines.Add(string.Format("<li><b>Number of Components:</b> {0}</li>", objectRepository.GetNumberOfComponents()));
      listOfLines.Add(string.Format("<li><b>Number of Pages:</b> {0}</li>", objectRepository.GetNumberOfPages()));
      listOfLines.Add(string.Format("<li><b>Number of Controls:</b> {0}</li>", objectRepository.GetNumberOfControls()));
      listOfLines.Add(string.Format("</ul>"));

      return listOfLines;
    }

  }
}
