/*
 * Builds an object repository of menus, components and pages, each holding controls, from HTML
 * snapshots of a web application, and then tidies that repository. Enroll parses one page's HTML,
 * selects the regions named by the configured pane controls, and sends each region to EnrollMenu,
 * EnrollComponent or EnrollPage. Those methods fill containers through EnrollMenuMethods or
 * EnrollContainerControls, which read names, locators and targets from the public virtual Get*
 * methods that subclasses can override. Once every page has been enrolled, PostProcessing runs a
 * fixed sequence of passes over the shared repository. Those passes resolve link targets, drop
 * orphan targets, number duplicate names, apply aliases and move controls common to all pages into
 * a main menu.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using HtmlAgilityPack;
using Renroria.Web.ObjectRepository;
using Renroria.Web.HtmlUtilityPack;

namespace Renroria.Web.Enroller
{
    /// <summary>
    /// Enrolls pages through the IEnroller members. All results go into the repository passed in,
    /// so one instance gathers state across many Enroll calls before PostProcessing runs.
    /// </summary>
    public class GenericEnroller : IEnroller
    {
        /// <summary>
        /// Repository shared by every enrollment and post-processing step. Containers are looked up
        /// and changed in place through it.
        /// </summary>
        protected Renroria.Web.ObjectRepository.GenericObjectRepository objectRepository;
        /// <summary>
        /// Holds the pane and web control definitions, aliases, identifier switches and link and
        /// label flags that drive every step.
        /// </summary>
        protected EnrollerConfiguration configuration;

        /// <summary>
        /// Raised with the page name each time EnrollPage creates a page or merges controls into an
        /// existing one.
        /// </summary>
        public event OnEnrolledPageEventHandler OnEnrolledPage;

        /// <summary>
        /// Keeps both references as given, with no null checks; a null argument only fails later,
        /// when Enroll or PostProcessing uses it.
        /// </summary>
        public GenericEnroller(Renroria.Web.ObjectRepository.GenericObjectRepository objectRepository, EnrollerConfiguration configuration)
        {
            this.objectRepository = objectRepository;
            this.configuration = configuration;
        }

        #region IEnroller Members

        #region Template Methods

        public void Enroll(String url, String html)
        {
            // The document is parsed once here, but helpers such as GetPageName and
            // GetPageIdentifier parse the raw html again on their own.
            HtmlDocument document = HtmlUtilities.GetHtmlDocument(html);

            if (document.DocumentNode != null)
            {
                // Pane controls run in configuration order. That order matters because the first
                // enrollment of a name creates the container and later ones only add to it when
                // Dynamic is set.
                foreach (EnrollerConfigurationPaneControl paneControl in this.configuration.ListOfPaneControls)
                {
                    // Locator is an XPath run from the document root; a null result means nothing
                    // matched, so that pane control adds nothing for this page.
                    HtmlNodeCollection nodes = document.DocumentNode.SelectNodes(paneControl.Locator);

                    if (nodes != null)
                    {
                        foreach (HtmlNode locatorNode in nodes)
                        {
                            // Ignored pane controls are skipped for each matched node. A type that
                            // is none of menu, component or page also falls through without
                            // effect.
                            if (!paneControl.IsTypeIgnored())
                            {
                                if (paneControl.IsTypeMenu())
                                {
                                    this.EnrollMenu(url, html, locatorNode, paneControl);
                                }
                                else if (paneControl.IsTypeComponent())
                                {
                                    this.EnrollComponent(url, html, locatorNode, paneControl);
                                }
                                else if (paneControl.IsTypePage())
                                {
                                    this.EnrollPage(url, html, locatorNode, paneControl);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Points the control on page fromPage whose XPath equals controlXPath at the page
        /// identified by toPage. A call with any empty argument, or with fromPage equal to toPage,
        /// does nothing.
        /// </summary>
        public virtual void EnRollReference(String fromPage, String toPage, String controlXPath)
        {
            if (String.IsNullOrEmpty(fromPage) || String.IsNullOrEmpty(toPage) || String.IsNullOrEmpty(controlXPath))
            {
                return;
            }

            if (fromPage != toPage)
            {
                ObjectRepositoryPage page = this.objectRepository.GetListOfPages().FirstOrDefault(p => p.PageIdentifier == fromPage);

                if (page != null)
                {
                    ObjectRepositoryControl control = page.ListOfControls.FirstOrDefault(c => c.XPath == controlXPath);

                    if (control != null)
                    {
                        // Location is cleared so that PostProcessControls resolves this control's
                        // target only through the PageIdentifier lookup, not the location match.
                        control.PageIdentifier = toPage;
                        control.Location = null;
                    }
                }
            }
        }

        public virtual String GetUniformResourceLocator(String url)
        {
            try
            {
                Uri uri = new Uri(url, UriKind.RelativeOrAbsolute);

                if (uri.IsAbsoluteUri)
                {
                    url = new Uri(url).LocalPath;
                }
            }
            catch { }

            return url;
        }

        #endregion

        #region PostProcessing

        /// <summary>
        /// The order matters. Menu processing renames pages before control targets are read from
        /// page names, orphan checks need those final names, and duplicate numbering runs before
        /// aliases and common-control extraction.
        /// </summary>
        public virtual void PostProcessing()
        {
            this.PostProcessingMenus();
            this.PostProcessingComponents();
            this.PostProcessingPages();
            this.PostProcessOrphans();
            this.PostProcessDuplicateControlNames();
            this.PostProcessPagesAliases();
            this.PostProcessControlsAliases();
            this.PostProcessCommonControls();
        }
        /// <summary>
        /// For each menu method whose Location matches a page's Location (ignoring case), renames
        /// that page to the method's Target. Controls on that page that pointed to the page's old
        /// name follow the rename. Then the menu's own controls are resolved.
        /// </summary>
        internal void PostProcessingMenus()
        {
            foreach (ObjectRepositoryMenu menu in this.objectRepository.GetListOfMenus())
            {
                foreach (ObjectRepositoryMenuMethod method in menu.ListOfMenuMethods)
                {
                    if (!String.IsNullOrEmpty(method.Location))
                    {
                        ObjectRepositoryPage page = this.objectRepository.GetListOfPages().FirstOrDefault(p => p.Location != null && p.Location.ToLower() == method.Location.ToLower());

                        if (page != null)
                        {
                            foreach (ObjectRepositoryControl control in page.ListOfControls)
                            {
                                // Controls whose Target equals their own page name are self links
                                // (see GetControlClass); updating them first keeps those links
                                // valid after the page name changes.
                                if (control.Target == page.Name)
                                {
                                    control.Target = method.Target;
                                }
                            }

                            page.Name = method.Target;
                        }
                    }
                }

                foreach (ObjectRepositoryControl control in menu.ListOfControls)
                {
                    this.PostProcessControls(control);
                }
            }
        }
        /// <summary>
        /// Resolves the target page of every control in every component through
        /// PostProcessControls.
        /// </summary>
        internal void PostProcessingComponents()
        {
            foreach (ObjectRepositoryComponent component in this.objectRepository.GetListOfComponents())
            {
                foreach (ObjectRepositoryControl control in component.ListOfControls)
                {
                    this.PostProcessControls(control);
                }
            }
        }
        /// <summary>
        /// Runs after PostProcessingMenus, so page controls pick up the page names that menus have
        /// already assigned.
        /// </summary>
        internal void PostProcessingPages()
        {
            foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
            {
                foreach (ObjectRepositoryControl control in page.ListOfControls)
                {
                    this.PostProcessControls(control);
                }
            }
        }
        /// <summary>
        /// Sets control.Target to the name of the page whose Location matches the control's
        /// Location, ignoring case. If the PageIdentifier also matches a page, that page wins,
        /// because that lookup runs second and overwrites Target.
        /// </summary>
        internal void PostProcessControls(ObjectRepositoryControl control)
        {
            if (!String.IsNullOrEmpty(control.Location))
            {
                ObjectRepositoryPage page = this.objectRepository.GetListOfPages().FirstOrDefault(p => p.Location != null && p.Location.ToLower() == control.Location.ToLower());

                if (page != null)
                {
                    control.Target = page.Name;
                }
            }

            if (!String.IsNullOrEmpty(control.PageIdentifier))
            {
                ObjectRepositoryPage page = this.objectRepository.GetListOfPages().FirstOrDefault(p => p.PageIdentifier != null && p.PageIdentifier.ToLower() == control.PageIdentifier.ToLower());

                if (page != null)
                {
                    control.Target = page.Name;
                }
            }
        }
        /// <summary>
        /// Clears any menu method Target that no longer names a page, comparing case-sensitively,
        /// so the menu only refers to pages that exist.
        /// </summary>
        internal void PostProcessOrphans()
        {
            foreach (ObjectRepositoryMenu menu in this.objectRepository.GetListOfMenus())
            {
                foreach (ObjectRepositoryMenuMethod method in menu.ListOfMenuMethods)
                {
                    if (!String.IsNullOrEmpty(method.Target))
                    {
                        ObjectRepositoryPage page = this.objectRepository.GetListOfPages().FirstOrDefault(p => p.Name != null && p.Name == method.Target);

                        if (page == null)
                        {
                            method.Target = null;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Applies every alias of type "Page" to all page names. A null NewValue, or any result
        /// that EnrollerUtilities.IsValidCSharpClass rejects, throws and stops post-processing.
        /// </summary>
        internal void PostProcessPagesAliases()
        {
            foreach (EnrollerConfigurationAlias alias in this.configuration.ListOfAliases.Where(o => o.Type == "Page"))
            {
                if (alias.NewValue == null)
                {
                    throw new InvalidOperationException("The new name cannot be null");
                }

                // CurrentValue becomes an anchored regex (see GetAliasPattern), so "*Old" replaces
                // only a trailing "Old" in each name.
                String pattern = this.GetAliasPattern(alias.CurrentValue);

                foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
                {
                    String newPageValue = Regex.Replace(page.Name, pattern, alias.NewValue);

                    if (!EnrollerUtilities.IsValidCSharpClass(newPageValue))
                    {
                        throw new InvalidOperationException("Name '" + newPageValue + "' is not a valid page name.");
                    }

                    // RenamePage is called for every page, including pages whose name the pattern
                    // did not change.
                    this.objectRepository.RenamePage(page.Name, newPageValue);
                }
            }
        }
        /// <summary>
        /// Applies every alias of type "Control" to control names in all menus, components and
        /// pages, using the same pattern rules as page aliases but with no name validity check.
        /// </summary>
        internal void PostProcessControlsAliases()
        {
            foreach (EnrollerConfigurationAlias alias in this.configuration.ListOfAliases.Where(o => o.Type == "Control"))
            {
                String pattern = this.GetAliasPattern(alias.CurrentValue);

                foreach (ObjectRepositoryMenu menu in this.objectRepository.GetListOfMenus())
                {
                    this.RenameContainerControls(menu, pattern, alias.NewValue);
                }
                foreach (ObjectRepositoryComponent component in this.objectRepository.GetListOfComponents())
                {
                    this.RenameContainerControls(component, pattern, alias.NewValue);
                }
                foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
                {
                    this.RenameContainerControls(page, pattern, alias.NewValue);
                }
            }
        }
        /// <summary>
        /// Replaces every regex match of the pattern in each control name of the container.
        /// </summary>
        internal void RenameContainerControls(ObjectRepositoryContainer container, String pattern, String newValue)
        {
            foreach (ObjectRepositoryControl control in container.ListOfControls)
            {
                control.Name = Regex.Replace(control.Name, pattern, newValue);
            }
        }
        /// <summary>
        /// Turns an alias such as "*Grid" into a regex from the first run of word characters found
        /// in value. A missing leading star adds "^" and a missing trailing star adds "$". So
        /// "Login" gives "^Login$", "*Button" gives "Button$", "Edit*" gives "^Edit" and "*Grid*"
        /// gives "Grid".
        /// </summary>
        internal String GetAliasPattern(String value)
        {
            String pattern = "";
            Match findStarts = Regex.Match(value, @"(\*?)(\w+)(\*?)");

            if (String.IsNullOrEmpty(findStarts.Groups[1].Value))
            {
                pattern += "^";
            }

            pattern += findStarts.Groups[2].Value;

            if (String.IsNullOrEmpty(findStarts.Groups[3].Value))
            {
                pattern += "$";
            }

            return pattern;
        }
        /// <summary>
        /// Runs only when the flag is set and every pane control is of type Page, which also holds
        /// when there are no pane controls. Control identity here is GetHashCode, so controls count
        /// as the same when their hash codes are equal.
        /// </summary>
        internal void PostProcessCommonControls()
        {
            if (this.configuration.EnrollerIncludePostProcessCommonControls)
            {
                if (this.configuration.ListOfPaneControls.All(p => p.Type == (int)EnrollerPaneControlType.Page))
                {
                    Int32 numberOfPages = this.objectRepository.GetListOfPages().Count;
                    String mainMenuName = "MainMenu";

                    // When a MainMenu already exists, every control found in any menu or component
                    // is removed from each page. The dictionary is used only as a set of hash
                    // codes.
                    if (this.objectRepository.IsMenuAdded(mainMenuName))
                    {
                        ObjectRepositoryMenu mainMenu = this.objectRepository.GetMenu(mainMenuName);

                        Dictionary<int, int> dictionaryOfCommonControls = new Dictionary<int, int>();

                        foreach (ObjectRepositoryMenu menu in this.objectRepository.GetListOfMenus())
                        {
                            foreach (ObjectRepositoryControl control in menu.ListOfControls)
                            {
                                if (!dictionaryOfCommonControls.ContainsKey(control.GetHashCode()))
                                {
                                    dictionaryOfCommonControls.Add(control.GetHashCode(), numberOfPages);
                                }
                            }
                        }
                        foreach (ObjectRepositoryComponent component in this.objectRepository.GetListOfComponents())
                        {
                            foreach (ObjectRepositoryControl control in component.ListOfControls)
                            {
                                if (!dictionaryOfCommonControls.ContainsKey(control.GetHashCode()))
                                {
                                    dictionaryOfCommonControls.Add(control.GetHashCode(), numberOfPages);
                                }
                            }
                        }
                        foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
                        {
                            foreach (int hashKey in dictionaryOfCommonControls.Keys)
                            {
                                // Removes at most one control per hash code from each page; a
                                // second control on the same page with that hash is left in place.
                                ObjectRepositoryControl control = page.ListOfControls.FirstOrDefault(d => d.GetHashCode() == hashKey);

                                if (control != null)
                                {
                                    page.RemoveControl(control);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Counts controls per hash code across all pages. Each occurrence adds
                        // one, so the count compares occurrences, not distinct pages, with the
                        // page count.
                        Dictionary<int, int> dictionaryOfCommonControls = new Dictionary<int, int>();

                        foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
                        {
                            foreach (ObjectRepositoryControl control in page.ListOfControls)
                            {
                                if (dictionaryOfCommonControls.ContainsKey(control.GetHashCode()))
                                {
                                    dictionaryOfCommonControls[control.GetHashCode()]++;
                                }
                                else
                                {
                                    dictionaryOfCommonControls.Add(control.GetHashCode(), 1);
                                }
                            }
                        }

                        // Common controls are those counted exactly numberOfPages times. With 4
                        // pages, a link found once on each page reaches 4 and is moved; one found
                        // on 3 pages stays. With no pages or no such control, the method returns
                        // without adding a menu.
                        List<int> listOfCommonControls = dictionaryOfCommonControls.Where(c => c.Value == numberOfPages).Select(c => c.Key).ToList();

                        if (listOfCommonControls.Count == 0)
                        {
                            return;
                        }

                        ObjectRepositoryMenu mainMenu = new ObjectRepositoryMenu() { Name = mainMenuName };

                        foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
                        {
                            // Each pass re-queries the page and removes one control. That way
                            // ListOfControls is not changed while it is being enumerated, and the
                            // loop ends only once RemoveControl has removed every matching control
                            // from that list.
                            while (page.ListOfControls.Any(c => listOfCommonControls.Contains(c.GetHashCode())))
                            {
                                ObjectRepositoryControl control = page.ListOfControls.FirstOrDefault(c => listOfCommonControls.Contains(c.GetHashCode()));

                                // Several pages carry their own copy of a common control, so only
                                // the first one met is added to the menu; the rest are only
                                // removed from their pages.
                                if (!mainMenu.IsControlAdded(control))
                                {
                                    mainMenu.AddControl(control);
                                }

                                page.RemoveControl(control);
                            }
                        }

                        this.objectRepository.AddMenu(mainMenu);
                    }
                }
            }
        }
        /// <summary>
        /// Gives controls unique names within each container, and only within it; the same name in
        /// two different containers is left alone.
        /// </summary>
        internal void PostProcessDuplicateControlNames()
        {
            foreach (ObjectRepositoryMenu menu in this.objectRepository.GetListOfMenus())
            {
                this.PostProcessControlNameDuplicates(menu);
            }
            foreach (ObjectRepositoryComponent component in this.objectRepository.GetListOfComponents())
            {
                this.PostProcessControlNameDuplicates(component);
            }
            foreach (ObjectRepositoryPage page in this.objectRepository.GetListOfPages())
            {
                this.PostProcessControlNameDuplicates(page);
            }
        }
        /// <summary>
        /// Makes two numbering passes. The first numbers controls that share both Name and Type,
        /// for example three "Save" buttons become "Save1", "Save2" and "Save3". The second numbers
        /// controls that still share a Name, leaving links, buttons and tables out.
        /// </summary>
        internal void PostProcessControlNameDuplicates(ObjectRepositoryContainer container)
        {
            Dictionary<String, String> dictionary = new Dictionary<String, String>();

            foreach (ObjectRepositoryControl control in container.ListOfControls)
            {
                String name = control.Name;
                String type = control.Type;

                // The key is Name and Type joined together. Each duplicated pair is recorded once,
                // with the counting done before any rename so the counts see the original names.
                if (container.ListOfControls.Count(c => c.Name == name && c.Type == type) > 1 && !dictionary.ContainsKey(name + type))
                {
                    dictionary.Add(name + type, name);
                }
            }

            foreach (KeyValuePair<String, String> entry in dictionary)
            {
                Int32 counter = 1;

                foreach (ObjectRepositoryControl control in container.ListOfControls)
                {
                    if ((control.Name + control.Type) == entry.Key)
                    {
                        // The counter restarts at 1 for each duplicated pair and follows list
                        // order, which EnrollContainerControls sorted by SortId.
                        control.Name = control.Name + counter.ToString();
                        counter++;
                    }
                }
            }

            // The dictionary is reused for the second pass, which works on names already changed
            // by the first.
            dictionary.Clear();

            foreach (ObjectRepositoryControl control in container.ListOfControls)
            {
                // Types starting with WebLink, WebButton or WebTable are left out of the name-only
                // pass, so a link and a field sharing a name keep it.
                if (!control.Type.StartsWith("WebLink") && !control.Type.StartsWith("WebButton") && !control.Type.StartsWith("WebTable"))
                {
                    String name = control.Name;

                    if (container.ListOfControls.Count(c => c.Name == name) > 1 && !dictionary.ContainsKey(name))
                    {
                        dictionary.Add(name, name);
                    }
                }
            }

            foreach (KeyValuePair<String, String> entry in dictionary)
            {
                Int32 counter = 1;

                foreach (ObjectRepositoryControl control in container.ListOfControls)
                {
                    if (!control.Type.StartsWith("WebLink") && !control.Type.StartsWith("WebButton") && !control.Type.StartsWith("WebTable") && control.Name == entry.Key)
                    {
                        control.Name = control.Name + counter.ToString();
                        counter++;
                    }
                }
            }
        }

        #endregion

        #region Virtual Methods

        /// <summary>
        /// Creates the menu named by the pane control on its first enrollment. Later pages add
        /// their anchors to it only when the pane control is Dynamic; otherwise repeat visits
        /// change nothing.
        /// </summary>
        internal void EnrollMenu(String url, String html, HtmlNode locatorNode, EnrollerConfigurationPaneControl paneControl)
        {
            if (!this.objectRepository.IsMenuAdded(paneControl.Name))
            {
                ObjectRepositoryMenu repositoryMenu = new ObjectRepositoryMenu();
                repositoryMenu.Name = paneControl.Name;
                repositoryMenu.Locator = paneControl.Locator;

                this.EnrollMenuMethods(url, html, locatorNode, repositoryMenu, paneControl);

                // The menu is added after it is filled, so IsMenuAdded stays false until its
                // methods are in place.
                this.objectRepository.AddMenu(repositoryMenu);
            }
            else if (paneControl.Dynamic)
            {
                ObjectRepositoryMenu repositoryMenu = this.objectRepository.GetMenu(paneControl.Name);

                if (repositoryMenu != null)
                {
                    this.EnrollMenuMethods(url, html, locatorNode, repositoryMenu, paneControl);
                }
            }
        }
        /// <summary>
        /// Same create-once, merge-if-Dynamic rule as EnrollMenu, but for components, which are
        /// filled with controls instead of menu methods.
        /// </summary>
        internal void EnrollComponent(String url, String html, HtmlNode locatorNode, EnrollerConfigurationPaneControl paneControl)
        {
            if (!this.objectRepository.IsComponentAdded(paneControl.Name))
            {
                ObjectRepositoryComponent repositoryComponent = new ObjectRepositoryComponent();
                repositoryComponent.Name = paneControl.Name;
                repositoryComponent.Locator = paneControl.Locator;

                this.EnrollContainerControls(url, html, locatorNode, repositoryComponent, paneControl);

                this.objectRepository.AddComponent(repositoryComponent);
            }
            else if (paneControl.Dynamic)
            {
                ObjectRepositoryComponent repositoryComponent = this.objectRepository.GetComponent(paneControl.Name);

                if (repositoryComponent != null)
                {
                    this.EnrollContainerControls(url, html, locatorNode, repositoryComponent, paneControl);
                }
            }
        }
        /// <summary>
        /// Page identity is the name from GetPageName. A new name creates a page. An existing name
        /// with a Dynamic pane merges controls into that page. An existing name without Dynamic
        /// creates another page with a numeric suffix.
        /// </summary>
        internal void EnrollPage(String url, String html, HtmlNode locatorNode, EnrollerConfigurationPaneControl paneControl)
        {
            if (!this.objectRepository.IsPageAdded(this.GetPageName(url, html, locatorNode)))
            {
                ObjectRepositoryPage repositoryPage = new ObjectRepositoryPage();
                repositoryPage.Name = this.GetPageName(url, html, locatorNode);
                repositoryPage.PageIdentifier = this.GetPageIdentifier(url, html, locatorNode);
                repositoryPage.IdentifierTitle = this.GetPageIdentifierTitle(url, html, locatorNode);
                repositoryPage.IdentifierLocation = this.GetPageIdentifierLocation(url, html, locatorNode);
                repositoryPage.IdentifierLocator = this.GetPageIdentifierLocator(url, html, locatorNode);
                repositoryPage.Location = this.GetPageLocation(url, html, locatorNode);

                this.EnrollContainerControls(url, html, locatorNode, repositoryPage, paneControl);

                this.objectRepository.AddPage(repositoryPage);

                if (this.OnEnrolledPage != null)
                {
                    this.OnEnrolledPage(repositoryPage.Name);
                }
            }
            else if (paneControl.Dynamic)
            {
                ObjectRepositoryPage repositoryPage = this.objectRepository.GetPage(this.GetPageName(url, html, locatorNode));

                if (repositoryPage != null)
                {
                    this.EnrollContainerControls(url, html, locatorNode, repositoryPage, paneControl);

                    if (this.OnEnrolledPage != null)
                    {
                        this.OnEnrolledPage(repositoryPage.Name);
                    }
                }
            }
            else
            {
                ObjectRepositoryPage repositoryPage = new ObjectRepositoryPage();
                String name = this.GetPageName(url, html, locatorNode);
                String basename = name;
                Int32 index = 1;

                // Finds the first free name by appending 1, 2, and so on to the base name. If
                // "OrdersPage" and "OrdersPage1" exist, the new page becomes "OrdersPage2".
                while (this.objectRepository.IsPageAdded(name))
                {
                    name = basename + index.ToString();
                    index++;
                }

                repositoryPage.Name = name;
                repositoryPage.PageIdentifier = this.GetPageIdentifier(url, html, locatorNode);
                repositoryPage.IdentifierTitle = this.GetPageIdentifierTitle(url, html, locatorNode);
                repositoryPage.IdentifierLocation = this.GetPageIdentifierLocation(url, html, locatorNode);
                repositoryPage.IdentifierLocator = this.GetPageIdentifierLocator(url, html, locatorNode);
                repositoryPage.Location = this.GetPageLocation(url, html, locatorNode);

                this.EnrollContainerControls(url, html, locatorNode, repositoryPage, paneControl);

                this.objectRepository.AddPage(repositoryPage);

                if (this.OnEnrolledPage != null)
                {
                    this.OnEnrolledPage(repositoryPage.Name);
                }
            }
        }

        #region Menus

        /// <summary>
        /// Adds one menu method for each anchor under the menu region. An anchor is skipped when
        /// target, name, path or location is empty, which includes external links when those are
        /// excluded, or when an equal method is already in the menu.
        /// </summary>
        internal void EnrollMenuMethods(String url, String html, HtmlNode locatorNode, ObjectRepositoryMenu repositoryMenu, EnrollerConfigurationPaneControl paneControl)
        {
            if (paneControl.Disregard)
            {
                return;
            }

            HtmlNodeCollection nodes = locatorNode.SelectNodes(".//a");

            if (nodes != null)
            {
                foreach (HtmlNode node in nodes)
                {
                    ObjectRepositoryMenuMethod method = new ObjectRepositoryMenuMethod();
                    method.Target = this.GetMenuMethodTarget(url, html, node, repositoryMenu);
                    method.Name = this.GetMenuMethodName(url, html, node, repositoryMenu);
                    method.Path = this.GetMenuMethodPath(url, html, node, repositoryMenu);
                    method.Location = this.GetMenuMethodLocation(url, html, node, repositoryMenu);

                    if (!String.IsNullOrEmpty(method.Target) && !String.IsNullOrEmpty(method.Name) && !String.IsNullOrEmpty(method.Path) && !String.IsNullOrEmpty(method.Location) && !repositoryMenu.IsMethodAdded(method))
                    {
                        repositoryMenu.AddMethod(method);
                    }
                }
            }
        }
        /// <summary>
        /// Fills a container from the configured web controls, runs each web control's locator
        /// relative to the region node, then reorders the container's controls by SortId.
        /// </summary>
        internal void EnrollContainerControls(String url, String html, HtmlNode locatorNode, ObjectRepositoryContainer repositoryContainer, EnrollerConfigurationPaneControl paneControl)
        {
            if (paneControl.Disregard)
            {
                return;
            }

            // Tracks nodes already claimed, so a node matched by several web control locators is
            // enrolled only by the first web control in configuration order.
            HashSet<HtmlNode> visitedNodes = new HashSet<HtmlNode>();

            foreach (EnrollerConfigurationWebControl webControl in this.configuration.ListOfWebControls)
            {
                HtmlNodeCollection nodes = locatorNode.SelectNodes(webControl.Locator);

                if (nodes != null)
                {
                    foreach (HtmlNode node in nodes)
                    {
                        if (visitedNodes.Contains(node))
                        {
                            continue;
                        }

                        // Hidden nodes, and web controls with no Attribute, mark the node as
                        // visited. Later web controls can then no longer claim it.
                        if (!HtmlUtilities.IsHtmlNodeVisible(node) || String.IsNullOrEmpty(webControl.Attribute))
                        {
                            visitedNodes.Add(node);
                            continue;
                        }

                        ObjectRepositoryControl control = new ObjectRepositoryControl();
                        control.Type = this.GetControlType(url, html, node, webControl, paneControl);
                        control.Name = this.GetControlName(url, html, node, webControl, paneControl);
                        control.Locator = this.GetControlLocator(url, html, node, webControl, paneControl);
                        control.Location = this.GetControlLocation(url, html, node, webControl, paneControl);
                        control.Ignore = this.GetControlIgnore(url, html, node, webControl, paneControl);

                        // Controls with no type, name or locator are dropped without being marked
                        // visited, so a later web control definition may still enroll the same
                        // node.
                        if (!String.IsNullOrEmpty(control.Type) && !String.IsNullOrEmpty(control.Name) && !String.IsNullOrEmpty(control.Locator))
                        {
                            control.XPath = this.GetControlXPath(node);
                            control.SortId = this.GetControlSortId(node, locatorNode.XPath);
                            control.Options = this.GetControlOptions(node);
                            control.Maxlength = this.GetControlMaxlength(node);
                            // Target is set only for links back to this container's own page (see
                            // GetControlClass); PostProcessControls may replace it later.
                            control.Target = this.GetControlClass(node, url, repositoryContainer.Name);

                            visitedNodes.Add(node);

                            if (!repositoryContainer.IsControlAdded(control))
                            {
                                repositoryContainer.AddControl(control);
                            }
                        }
                    }
                }
            }

            // ToList copies the sorted order before Clear. Sorting the list lazily and then
            // clearing it would leave nothing to add back. The sort compares the SortId strings
            // and keeps ties in their existing order.
            List<ObjectRepositoryControl> sortedControls = repositoryContainer.ListOfControls.OrderBy(c => c.SortId).ToList();

            repositoryContainer.ListOfControls.Clear();

            foreach (ObjectRepositoryControl control in sortedControls)
            {
                repositoryContainer.ListOfControls.Add(control);
            }
        }
        /// <summary>
        /// Returns the PascalCasing form of the anchor text with "Page" appended, using the same
        /// suffix GetPageName adds, so PostProcessingMenus can rename pages to it; empty text gives
        /// null.
        /// </summary>
        public virtual String GetMenuMethodTarget(String url, String html, HtmlNode node, ObjectRepositoryMenu repositoryMenu)
        {
            String path = this.GetMenuMethodPath(url, html, node, repositoryMenu);

            if (String.IsNullOrEmpty(path))
            {
                return null;
            }

            return EnrollerUtilities.PascalCasing(path, true) + "Page";
        }
        /// <summary>
        /// Same as the target but without the "Page" suffix; anchors with empty text give null, and
        /// EnrollMenuMethods skips them.
        /// </summary>
        public virtual String GetMenuMethodName(String url, String html, HtmlNode node, ObjectRepositoryMenu repositoryMenu)
        {
            String path = this.GetMenuMethodPath(url, html, node, repositoryMenu);

            if (String.IsNullOrEmpty(path))
            {
                return null;
            }

            return EnrollerUtilities.PascalCasing(path, true);
        }
        /// <summary>
        /// The anchor's inner text is the source for both the method name and its target.
        /// </summary>
        public virtual String GetMenuMethodPath(String url, String html, HtmlNode node, ObjectRepositoryMenu repositoryMenu)
        {
            return HtmlUtilities.GetHtmlNodeInnerText(node);
        }
        /// <summary>
        /// Returns null for anchors that leave the application when external links are excluded.
        /// Otherwise it returns the href, resolved against the page address, reduced by
        /// GetUniformResourceLocator.
        /// </summary>
        public virtual String GetMenuMethodLocation(String url, String html, HtmlNode node, ObjectRepositoryMenu repositoryMenu)
        {
            String href = node.GetAttributeValue("href", null);

            if (String.IsNullOrEmpty(href))
            {
                return null;
            }

            // The check resolves href against the application address, while the value returned is
            // resolved against the full page address.
            if (!this.configuration.EnrollerIncludeExternalLinks)
            {
                String applicationUrl = EnrollerUtilities.GetApplicationUrl(url);
                String absoluteUrl = EnrollerUtilities.GetAbsoluteUrl(applicationUrl, href);

                if (!EnrollerUtilities.IsUrlValidApplicationURL(applicationUrl, absoluteUrl))
                {
                    return null;
                }
            }

            return this.GetUniformResourceLocator(EnrollerUtilities.GetAbsoluteUrl(url, href));
        }

        #endregion

        #region Pages

        /// <summary>
        /// Builds the name from the title, the extension-free location and the locator value, each
        /// included only when its configuration switch is on. The three are joined with spaces and
        /// passed to PascalCasing, and "Page" is appended.
        /// </summary>
        public virtual String GetPageName(String url, String html, HtmlNode node)
        {
            String identifierLocation = "";

            if (this.configuration.IncludeIdentifierLocation)
            {
                identifierLocation = this.GetUniformResourceLocator(url);
                identifierLocation = EnrollerUtilities.RemoveFileNameExtension(identifierLocation);
            }

            String identifierTitle = "";

            if (this.configuration.IncludeIdentifierTitle)
            {
                String htmlTitle = HtmlUtilities.GetHtmlDocumentTitle(html);

                if (!String.IsNullOrEmpty(htmlTitle))
                {
                    identifierTitle = htmlTitle;
                }
            }

            String identifierLocator = "";

            if (this.configuration.IncludeIdentifierLocator && HtmlUtilities.GetHtmlDocument(html).DocumentNode != null)
            {
                identifierLocator = EnrollerUtilities.GetIdentifierLocatorValue(this.configuration.IdentifierLocator, node);
            }

            String path = String.Format("{0} {1} {2}", identifierTitle, identifierLocation, identifierLocator) ;

            // Special cases apply only when the joined text is exactly a root or a login or base
            // path. With only the location on, " / " trims to "/" and becomes "Front" before
            // casing, and "/Login" in any case becomes "UnknownLogin".
            if (path.Trim() == "/")
            {
                path = "Front";
            }
            else if (path.Trim().ToLower() == "/login")
            {
                path = "UnknownLogin";
            }
            else if (path.Trim().ToLower() == "/base")
            {
                path = "UnknownBase";
            }

            return EnrollerUtilities.PascalCasing(path, true) + "Page";
        }
        /// <summary>
        /// Joins location, title text and locator value with "#" in that order, skipping those
        /// switched off or missing. With location "/orders" and title "Orders" the result is
        /// "/orders#Orders"; with every switch off it is the empty string.
        /// </summary>
        public virtual String GetPageIdentifier(String url, String html, HtmlNode node)
        {
            HtmlDocument htmlDocument = HtmlUtilities.GetHtmlDocument(html);

            if (htmlDocument.DocumentNode != null)
            {
                List<String> identifiers = new List<String>();

                if (this.configuration.IncludeIdentifierLocation)
                {
                    identifiers.Add(this.GetUniformResourceLocator(url));
                }
                if (this.configuration.IncludeIdentifierTitle)
                {
                    // The title is read here from the //title node's inner text, while GetPageName
                    // and GetPageIdentifierTitle use GetHtmlDocumentTitle.
                    HtmlNode titleNode = htmlDocument.DocumentNode.SelectSingleNode("//title");

                    if (titleNode != null)
                    {
                        identifiers.Add(HtmlUtilities.GetHtmlNodeInnerText(titleNode));
                    }
                }
                if (this.configuration.IncludeIdentifierLocator)
                {
                    String locatorValue = EnrollerUtilities.GetIdentifierLocatorValue(this.configuration.IdentifierLocator, node);

                    if (!String.IsNullOrEmpty(locatorValue))
                    {
                        identifiers.Add(locatorValue);
                    }
                }

                return String.Join("#", identifiers);
            }

            return null;
        }
        public virtual String GetPageIdentifierTitle(String url, String html, HtmlNode node)
        {
            if (this.configuration.IncludeIdentifierTitle)
            {
                String htmlTitle = HtmlUtilities.GetHtmlDocumentTitle(html);

                if (!String.IsNullOrEmpty(htmlTitle))
                {
                    return htmlTitle;
                }
            }

            return null;
        }
        public virtual String GetPageIdentifierLocation(String url, String html, HtmlNode node)
        {
            if (this.configuration.IncludeIdentifierLocation)
            {
                return this.GetUniformResourceLocator(url);
            }

            return null;
        }
        /// <summary>
        /// Returns C# source for a By.XPath locator that finds the identifier element by its
        /// normalised text, or null when the locator switch is off, no locator is configured, or
        /// the node yields no value.
        /// </summary>
        public virtual String GetPageIdentifierLocator(String url, String html, HtmlNode node)
        {
            if (this.configuration.IncludeIdentifierLocator)
            {
                if (!String.IsNullOrEmpty(this.configuration.IdentifierLocator) && HtmlUtilities.GetHtmlDocument(html).DocumentNode != null)
                {
                    String identifierLocatorValue = EnrollerUtilities.GetIdentifierLocatorValue(this.configuration.IdentifierLocator, node);

                    if (!String.IsNullOrEmpty(identifierLocatorValue))
                    {
                        String matchingIdentifierLocator = EnrollerUtilities.GetMatchingIdentifierLocator(this.configuration.IdentifierLocator, node);
                        Int32 index = matchingIdentifierLocator.LastIndexOf('/');

                        if (index > -1)
                        {
                            if (!String.IsNullOrEmpty(matchingIdentifierLocator))
                            {
                                // Double quotes are escaped with a backslash so the XPath can sit
                                // inside the generated quoted C# string.
                                matchingIdentifierLocator = matchingIdentifierLocator.Replace("\"", "\\\"");
                            }

                            // When the last step has no predicate, a new text predicate is
                            // appended, as in "//h1" becoming "//h1[normalize-space()=...]".
                            // Otherwise the text test joins the last predicate with "and", as in
                            // "//div[@id='x']" becoming "//div[@id='x' and
                            // normalize-space()=...]".
                            if (!matchingIdentifierLocator.Contains('[') || matchingIdentifierLocator.LastIndexOf('/') > matchingIdentifierLocator.LastIndexOf(']'))
                            {
                                return "By.XPath(\"" + matchingIdentifierLocator + "[normalize-space()=" + HtmlUtilities.GetCSharpString(HtmlUtilities.GetXPathLiteral(identifierLocatorValue)) + "]\")";
                            }
                            else
                            {
                                String s = matchingIdentifierLocator.Substring(0, matchingIdentifierLocator.LastIndexOf(']'));

                                return "By.XPath(\"" + s + " and normalize-space()=" + HtmlUtilities.GetCSharpString(HtmlUtilities.GetXPathLiteral(identifierLocatorValue)) + "]\")";
                            }
                        }
                    }
                }
            }

            return null;
        }
        /// <summary>
        /// The page's Location is its reduced path; the PostProcessing passes match menu methods
        /// and controls to pages by comparing it case-insensitively.
        /// </summary>
        public virtual String GetPageLocation(String url, String html, HtmlNode node)
        {
            return this.GetUniformResourceLocator(url);
        }

        #endregion

        #region Controls

        public virtual String GetControlType(String url, String html, HtmlNode node, EnrollerConfigurationWebControl webControl, EnrollerConfigurationPaneControl paneControl)
        {
            return webControl.Type;
        }
        /// <summary>
        /// The name comes from, in order, the configured attribute, or the unique locator id values
        /// when the web control has no XPath template, then the caption when one exists. An empty
        /// result gives null, and the result is formatted with PascalCasing.
        /// </summary>
        public virtual String GetControlName(String url, String html, HtmlNode node, EnrollerConfigurationWebControl webControl, EnrollerConfigurationPaneControl paneControl)
        {
            String value = node.GetAttributeValue(webControl.Attribute, null);

            if (String.IsNullOrEmpty(webControl.XPath))
            {
                String attribute = HtmlUtilities.GetHtmlNodeUniqueLocatorId(html, node, webControl.Attribute, paneControl.Locator);

                value = HtmlUtilities.GetHtmlNodeUniqueLocatorIdValues(node, attribute);
            }

            String caption = this.GetControlCaption(html, node, webControl);

            if (!String.IsNullOrEmpty(caption))
            {
                value = caption;
            }

            if (String.IsNullOrEmpty(value))
            {
                return null;
            }

            // Links or buttons that call window.print() in href or onclick get no name, so
            // EnrollContainerControls drops them.
            if (HtmlUtilities.IsHtmlNodeLink(node) || HtmlUtilities.IsHtmlNodeButton(node))
            {
                String href = node.GetAttributeValue("href", null);

                if (!String.IsNullOrEmpty(href))
                {
                    if (href.Contains("window.print()"))
                    {
                        return null;
                    }
                }

                String onClick = node.GetAttributeValue("onclick", null);

                if (!String.IsNullOrEmpty(onClick))
                {
                    if (onClick.Contains("window.print()"))
                    {
                        return null;
                    }
                }
            }

            return this.GetControlNameFormatted(webControl, value);
        }
        public virtual String GetControlLocator(String url, String html, HtmlNode node, EnrollerConfigurationWebControl webControl, EnrollerConfigurationPaneControl paneControl)
        {
            // Returning null here for links leaving the application makes EnrollContainerControls
            // drop them when external links are excluded.
            if (!this.configuration.EnrollerIncludeExternalLinks && HtmlUtilities.IsHtmlNodeLink(node))
            {
                String href = node.GetAttributeValue("href", null);

                if (!String.IsNullOrEmpty(href))
                {
                    String applicationUrl = EnrollerUtilities.GetApplicationUrl(url);
                    String absoluteUrl = EnrollerUtilities.GetAbsoluteUrl(applicationUrl, href);

                    if (!EnrollerUtilities.IsUrlValidApplicationURL(applicationUrl, absoluteUrl))
                    {
                        return null;
                    }
                }
            }

            if (String.IsNullOrEmpty(webControl.XPath))
            {
                String attribute = HtmlUtilities.GetHtmlNodeUniqueLocatorId(html, node, webControl.Attribute, paneControl.Locator);

                return HtmlUtilities.GetHtmlNodeUniqueLocatorIdDescriptor(node, attribute, paneControl.Locator);
            }

            String attributeValue = node.GetAttributeValue(webControl.Attribute, null);

            // The pseudo attribute "linktext" means the link's inner text is used instead of a
            // real attribute.
            if (webControl.Attribute == "linktext")
            {
                attributeValue = HtmlUtilities.GetHtmlNodeInnerText(node);
            }
            if (String.IsNullOrEmpty(attributeValue))
            {
                return null;
            }

            return String.Format(webControl.XPath, attributeValue);
        }
        /// <summary>
        /// For links this is the href, resolved against the page address, reduced to its local
        /// path. For tables it is that of the first anchor inside the table. Otherwise it is the
        /// raw href attribute or null.
        /// </summary>
        public virtual String GetControlLocation(String url, String html, HtmlNode node, EnrollerConfigurationWebControl webControl, EnrollerConfigurationPaneControl paneControl)
        {
            if (HtmlUtilities.IsHtmlNodeLink(node))
            {
                String href = node.GetAttributeValue("href", null);

                if (!String.IsNullOrEmpty(href))
                {
                    return this.GetUniformResourceLocator(EnrollerUtilities.GetAbsoluteUrl(url, href));
                }
            }
            if (HtmlUtilities.IsHtmlNodeTable(node))
            {
                HtmlNode childNodeAnchor = node.SelectSingleNode(".//a");

                if (childNodeAnchor != null)
                {
                    String href = childNodeAnchor.GetAttributeValue("href", null);

                    if (!String.IsNullOrEmpty(href))
                    {
                        return this.GetUniformResourceLocator(EnrollerUtilities.GetAbsoluteUrl(url, href));
                    }
                }
            }

            // For nodes that are neither a link with an href nor a table with a linked anchor, the
            // raw href is returned, unresolved and unreduced.
            return node.GetAttributeValue("href", null);
        }
        /// <summary>
        /// When external links are included they are kept but marked with the string "True". This
        /// complements GetControlLocator, which drops such links when they are excluded.
        /// </summary>
        public virtual String GetControlIgnore(String url, String html, HtmlNode node, EnrollerConfigurationWebControl webControl, EnrollerConfigurationPaneControl paneControl)
        {
            if (this.configuration.EnrollerIncludeExternalLinks && HtmlUtilities.IsHtmlNodeLink(node))
            {
                String href = node.GetAttributeValue("href", null);

                if (!String.IsNullOrEmpty(href))
                {
                    String applicationUrl = EnrollerUtilities.GetApplicationUrl(url);
                    String absoluteUrl = EnrollerUtilities.GetAbsoluteUrl(applicationUrl, href);

                    if (!EnrollerUtilities.IsUrlValidApplicationURL(applicationUrl, absoluteUrl))
                    {
                        return "True";
                    }
                }
            }

            return null;
        }
        /// <summary>
        /// Caption priority runs from the associated label (when labels are enabled), to a button's
        /// value attribute, then its inner text, then a link's inner text, then its title
        /// attribute. Null means GetControlName keeps the attribute-based value.
        /// </summary>
        public virtual String GetControlCaption(String html, HtmlNode node, EnrollerConfigurationWebControl webControl)
        {
            if (this.configuration.EnrollerIncludeLabels)
            {
                String labelNodeValue = HtmlUtilities.GetHtmlNodeLabel(html, node);

                if (!String.IsNullOrEmpty(labelNodeValue))
                {
                    return labelNodeValue;
                }
            }
            if (HtmlUtilities.IsHtmlNodeButton(node))
            {
                String value = node.GetAttributeValue("value", null);

                if (!String.IsNullOrEmpty(value))
                {
                    return value;
                }

                String innerText = HtmlUtilities.GetHtmlNodeInnerText(node);

                if (!String.IsNullOrEmpty(innerText))
                {
                    return innerText;
                }
            }
            if (HtmlUtilities.IsHtmlNodeLink(node))
            {
                String innerText = HtmlUtilities.GetHtmlNodeInnerText(node);

                if (!String.IsNullOrEmpty(innerText))
                {
                    return innerText;
                }

                String title = node.GetAttributeValue("title", null);

                if (!String.IsNullOrEmpty(title))
                {
                    return title;
                }
            }

            return null;
        }
        /// <summary>
        /// Override point for naming. The default casts the first character differently from page
        /// and menu names, which pass true to PascalCasing.
        /// </summary>
        public virtual String GetControlNameFormatted(EnrollerConfigurationWebControl webControl, String attribute)
        {
            return EnrollerUtilities.PascalCasing(attribute, false);
        }
        /// <summary>
        /// Combo boxes return their option list. Tables return the cell index of their first anchor
        /// and its raw inner text joined by ";", for example "2;Edit".
        /// </summary>
        public virtual String GetControlOptions(HtmlNode node)
        {
            if (HtmlUtilities.IsHtmlNodeComboBox(node))
            {
                return HtmlUtilities.GetHtmlNodeSelectOptions(node);
            }
            if (HtmlUtilities.IsHtmlNodeTable(node))
            {
                HtmlNode linkNode = node.SelectSingleNode(".//a");

                if (linkNode != null)
                {
                    String innerText = linkNode.InnerText;

                    if (!String.IsNullOrEmpty(innerText))
                    {
                        return HtmlUtilities.GetIndexOfNodeWithTag(linkNode, "td") + ";" + innerText;
                    }
                }
            }
            return null;
        }
        public virtual String GetControlXPath(HtmlNode node)
        {
            return node.XPath;
        }
        /// <summary>
        /// The sort key is the node's XPath made sortable relative to the container region, so
        /// controls end up in document order within it.
        /// </summary>
        public virtual String GetControlSortId(HtmlNode node, String basePath)
        {
            return HtmlUtilities.GetHtmlNodeSortedXPath(node, basePath);
        }
        /// <summary>
        /// An empty maxlength attribute is returned as null, the same as a missing one.
        /// </summary>
        public virtual String GetControlMaxlength(HtmlNode node)
        {
            String maxLength = node.GetAttributeValue("maxlength", null);

            if (!String.IsNullOrEmpty(maxLength))
            {
                return maxLength;
            }

            return null;
        }
        /// <summary>
        /// Returns the container name when a link points back to its own page. That is the case for
        /// an href starting with "#", or when the resolved href splits on "?" into exactly two
        /// parts whose first part equals url exactly. Any other link, or a non-link, gives null.
        /// </summary>
        public virtual String GetControlClass(HtmlNode node, String url, String target)
        {
            if (HtmlUtilities.IsHtmlNodeLink(node))
            {
                String href = node.GetAttributeValue("href", null);

                if (!String.IsNullOrEmpty(href))
                {
                    if (href.StartsWith("#"))
                    {
                        return target;
                    }
                    if (href.Contains("?"))
                    {
                        String absoluteUrl = EnrollerUtilities.GetAbsoluteUrl(EnrollerUtilities.GetApplicationUrl(url), href);

                        if (absoluteUrl.Contains("?"))
                        {
                            List<String> urlParts = absoluteUrl.Split(new Char[] { '?' }).ToList();

                            if (urlParts.Count == 2 && url == urlParts[0])
                            {
                                return target;
                            }
                        }
                    }
                }
            }

            return null;
        }

        #endregion

        #endregion

        #endregion
    }
}
