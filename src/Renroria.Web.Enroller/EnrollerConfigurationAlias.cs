/*
 * Stores one alias entry as three free-form strings: a type, a current value and the new value
 * that pairs with it.
 */
namespace Renroria.Web.Enroller
{
    using System;

    public class EnrollerConfigurationAlias
    {
        /// <summary>
        /// All three fields start null, and nothing here requires them to be set or non-empty.
        /// </summary>
        private string type;
        private string currentValue;
        private string newValue;

        public string Type
        {
            get { return type; }
            set { type = value; }
        }

        public string CurrentValue
        {
            get { return currentValue; }
            set { currentValue = value; }
        }

        public string NewValue
        {
            get { return newValue; }
            set { newValue = value; }
        }
    }
}
