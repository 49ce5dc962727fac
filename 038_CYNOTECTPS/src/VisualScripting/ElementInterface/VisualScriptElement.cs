/*
 * Base for script elements: subclasses must supply a display name. Every virtual capability flag
 * defaults to false, lookups default to null or an empty pair, and the setters do nothing, so a
 * subclass overrides only what it uses.
 */
using System.Collections.Generic;

namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public abstract class VisualScriptElement
    {
        /// <summary>
        /// Each element starts with placeholder text; the field is a struct, so each instance holds
        /// its own copy and editing one element's text leaves the others unchanged.
        /// </summary>
        public ElementDescription Description = new ElementDescription
        {
            ElementFunction = "No desctiption.",
            Inputs = "No description about inputs.",
            Output = "No description about outputs."
        };

        private string m_categorizationTag = "Uncategorized ";

        protected VisualScriptElement()
        {
        }

        public abstract string DisplayName { get; }

        public virtual void SetOption(string key, string value)
        {
        }

        public virtual void SetDetailsText(string text)
        {
        }

        public virtual bool RequiresDetailedView
        {
            get { return false; }
        }

        public virtual IDesignTimeDetails DesignTimeDetails
        {
            get { return null; }
        }

        public virtual bool RequiresRuntimeWindow
        {
            get { return false; }
        }

        public virtual bool RequiresRuntimeConsole
        {
            get { return false; }
        }

        public virtual bool RequiresDatabaseModifications
        {
            get { return false; }
        }

        /// <summary>
        /// Returns null, not an empty sequence, so a foreach over the default throws.
        /// </summary>
        public virtual IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get { return null; }
        }

        /// <summary>
        /// The default pair has both its key and its value null.
        /// </summary>
        public virtual KeyValuePair<string, string> DetailsText
        {
            get { return default(KeyValuePair<string, string>); }
        }

        public virtual bool RequiresStructureNameDictionary
        {
            get { return false; }
        }

        public string CategorizationTag
        {
            get { return m_categorizationTag; }
            set
            {
                // The tag changes only when the current tag is non-null and the new value differs.
                // For example, setting null replaces the default tag, and every later set is then
                // ignored.
                if (m_categorizationTag != null && value != m_categorizationTag)
                {
                    m_categorizationTag = value;
                }
            }
        }
    }
}
