/*
 * Describes one pane control by name, integer type code, locator and three flags. Four predicates
 * compare the stored code with members of EnrollerPaneControlType.
 */
namespace Renroria.Web.Enroller
{
    using System;

    public class EnrollerConfigurationPaneControl
    {
        private string name;
        /// <summary>
        /// The code is kept as an int rather than the enum, so any integer fits. A code equal to
        /// none of Menu, Component, Page or Ignored makes all four IsType methods return false.
        /// </summary>
        private int type;
        private string locator;
        /// <summary>
        /// Descend, Dynamic and Disregard all default to false.
        /// </summary>
        private bool descend;
        private bool dynamic;
        private bool disregard;

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public int Type
        {
            get { return type; }
            set { type = value; }
        }

        public string Locator
        {
            get { return locator; }
            set { locator = value; }
        }

        public bool Descend
        {
            get { return descend; }
            set { descend = value; }
        }

        public bool Dynamic
        {
            get { return dynamic; }
            set { dynamic = value; }
        }

        public bool Disregard
        {
            get { return disregard; }
            set { disregard = value; }
        }

        /// <summary>
        /// Each predicate casts its enum member to int and tests it for equality with Type, so the
        /// results depend on the enum's numeric values. A fresh instance has Type 0.
        /// </summary>
        public bool IsTypeMenu()
        {
            if (Type == (int)EnrollerPaneControlType.Menu)
            {
                return true;
            }
            return false;
        }

        public bool IsTypeComponent()
        {
            if (Type == (int)EnrollerPaneControlType.Component)
            {
                return true;
            }
            return false;
        }

        public bool IsTypePage()
        {
            if (Type == (int)EnrollerPaneControlType.Page)
            {
                return true;
            }
            return false;
        }

        public bool IsTypeIgnored()
        {
            if (Type == (int)EnrollerPaneControlType.Ignored)
            {
                return true;
            }
            return false;
        }
    }
}
