/*
 * Holds the enroller settings as one mutable object: three lists of pane-control, web-control and
 * alias entries, plus include flags and an identifier locator string. The class only stores values
 * and does no checking or processing. Outside the assembly the lists can be changed item by item
 * but never replaced.
 */
namespace Renroria.Web.Enroller
{
    using System.Collections.Generic;

    public class EnrollerConfiguration
    {
        /// <summary>
        /// The three lists start empty; owners fill them in place.
        /// </summary>
        private List<EnrollerConfigurationPaneControl> listOfPaneControls = new List<EnrollerConfigurationPaneControl>();
        private List<EnrollerConfigurationWebControl> listOfWebControls = new List<EnrollerConfigurationWebControl>();
        private List<EnrollerConfigurationAlias> listOfAliases = new List<EnrollerConfigurationAlias>();

        /// <summary>
        /// Every include flag defaults to true except EnrollerIncludeExternalLinks, which starts
        /// false, so a new instance has identifier title, location, locator, labels and
        /// post-processing switched on.
        /// </summary>
        private bool includeIdentifierTitle = true;
        private bool includeIdentifierLocation = true;
        private bool includeIdentifierLocator = true;
        /// <summary>
        /// There is no initializer, so IdentifierLocator stays null until it is set, even though
        /// IncludeIdentifierLocator starts true.
        /// </summary>
        private string identifierLocator;
        private bool enrollerIncludeLabels = true;
        private bool enrollerIncludeExternalLinks = false;
        private bool enrollerIncludePostProcessCommonControls = true;

        public List<EnrollerConfigurationPaneControl> ListOfPaneControls
        {
            get { return listOfPaneControls; }
            // The internal setter lets code in the same assembly swap the whole list, while
            // outside callers can only add or remove items. A list reference taken earlier may
            // then no longer be the one this object holds.
            internal set { listOfPaneControls = value; }
        }

        public List<EnrollerConfigurationWebControl> ListOfWebControls
        {
            get { return listOfWebControls; }
            // This works the same way as ListOfPaneControls: same-assembly code may replace the
            // list, and it is not checked against null.
            internal set { listOfWebControls = value; }
        }

        /// <summary>
        /// The setter is private, so callers fill the list in place.
        /// </summary>
        public List<EnrollerConfigurationAlias> ListOfAliases
        {
            get { return listOfAliases; }
            private set { listOfAliases = value; }
        }

        public bool IncludeIdentifierTitle
        {
            get { return includeIdentifierTitle; }
            set { includeIdentifierTitle = value; }
        }

        public bool IncludeIdentifierLocation
        {
            get { return includeIdentifierLocation; }
            set { includeIdentifierLocation = value; }
        }

        public bool IncludeIdentifierLocator
        {
            get { return includeIdentifierLocator; }
            set { includeIdentifierLocator = value; }
        }

        public string IdentifierLocator
        {
            get { return identifierLocator; }
            set { identifierLocator = value; }
        }

        public bool EnrollerIncludeLabels
        {
            get { return enrollerIncludeLabels; }
            set { enrollerIncludeLabels = value; }
        }

        public bool EnrollerIncludeExternalLinks
        {
            get { return enrollerIncludeExternalLinks; }
            set { enrollerIncludeExternalLinks = value; }
        }

        public bool EnrollerIncludePostProcessCommonControls
        {
            get { return enrollerIncludePostProcessCommonControls; }
            set { enrollerIncludePostProcessCommonControls = value; }
        }
    }
}
