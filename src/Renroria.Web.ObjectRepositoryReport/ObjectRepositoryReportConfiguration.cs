/*
 * Plain settings holder read by GenericObjectRepositoryReport.Execute. Every string starts null
 * and every flag starts false, so each section must be switched on explicitly.
 */
namespace Renroria.Web.ObjectRepositoryReport
{
  public class ObjectRepositoryReportConfiguration
  {
    private string _Name = null;
    private string _ProjectName = null;
    private string _SubProjectName = null;
    private string _ObjectRepositoryPath = null;
    private bool _IncludeStatitics = false;
    private bool _IncludePages = false;
    private bool _IncludeSiteMap = false;
    private string _Header = null;


    /// <summary>
    /// Required by Execute and joined directly with SubProjectName to form the report's file name.
    /// </summary>
    public string Name
    {
      get { return _Name; }
      set { _Name = value; }
    }

    public string ProjectName
    {
      get { return _ProjectName; }
      set { _ProjectName = value; }
    }

    public string SubProjectName
    {
      get { return _SubProjectName; }
      set { _SubProjectName = value; }
    }

    /// <summary>
    /// Directory the report is written into; Execute requires it to be non-empty, and it must
    /// already exist.
    /// </summary>
    public string ObjectRepositoryPath
    {
      get { return _ObjectRepositoryPath; }
      set { _ObjectRepositoryPath = value; }
    }

    public bool IncludeStatitics
    {
      get { return _IncludeStatitics; }
      set { _IncludeStatitics = value; }
    }

    public bool IncludePages
    {
      get { return _IncludePages; }
      set { _IncludePages = value; }
    }

    public bool IncludeSiteMap
    {
      get { return _IncludeSiteMap; }
      set { _IncludeSiteMap = value; }
    }

    /// <summary>
    /// When non-empty, replaces the default title built from ProjectName.
    /// </summary>
    public string Header
    {
      get { return _Header; }
      set { _Header = value; }
    }

  }
}
