using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;

namespace MELVOTRO.framework.commonObjects
{
    /// <summary>
    /// Shared part of the automation engines (project, task): the caller's identity, the helpers,
    /// the response of the event being handled, and the run log of rules and actions.
    /// </summary>
    public abstract class AutomationBase
    {
        protected long companyKey;
        protected long userKey;
        protected string userEmail;
        protected int culture;
        protected EventResponse response = new EventResponse();
        protected DAL d = new DAL();
        protected GALTEVIO.Framework.Utilities u = new GALTEVIO.Framework.Utilities();
        protected Functions f = new Functions();
        protected WJsonSerializer ser = new WJsonSerializer();
        protected CSUtilities csu = new CSUtilities();

        protected AutomationBase(long companyKey, long userKey, string userEmail, int culture)
        {
            this.companyKey = companyKey;
            this.userKey = userKey;
            this.userEmail = userEmail;
            this.culture = culture;
        }

        /// <summary>
        /// Starts a fresh response for the event; the engines fill it in.
        /// </summary>
        public virtual EventResponse handleEvent(string trigger, long triggeringEntityKey, ASObject data)
        {
            response = new EventResponse();
            return response;
        }

        protected void addError(string error, bool isActionError = false)
        {
            response.addError(error, isActionError);
        }

        protected void addActionItem(long ruleKey, long actionKey, string actionType, long actionEntityKey, string message, string data)
        {
            response.addActionItem(ruleKey, actionKey, actionType, actionEntityKey, message, ser.DeserializeObject(data));
        }

        protected void addActionItem(long ruleKey, long actionKey, string actionType, long actionEntityKey, string message, ASObject data = null)
        {
            response.addActionItem(ruleKey, actionKey, actionType, actionEntityKey, message, data);
        }

        /// <summary>
        /// Writes an entry to the action log as done by this user of this company.
        /// </summary>
        protected void logEvent(string entity, long entityKey, string action, long projectKey, string comments, string reference, string sourceCompanyID)
        {
            f.LogEvent(companyKey, userKey, entity, entityKey, action, projectKey, comments, reference, sourceCompanyID);
        }

        /// <summary>
        /// Logs the start of a rule run and returns its key.
        /// </summary>
        protected long logAutoEventStart(long ruleKey)
        {
            d.RemoveParameters(false);
            d.AddParameter("@RuleKey", ruleKey);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            d.ExecNonQuery("sptAutoEventInsert");
            return d.ReturnValue;
        }

        protected void logAutoEventEnd(long autoEventKey, string errors)
        {
            d.RemoveParameters(false);
            d.AddParameter("@AutoEventKey", autoEventKey);
            d.AddParameter("@Errors", errors);
            d.ExecNonQuery("sptAutoEventUpdate");
        }

        /// <summary>
        /// Logs the start of one action of a rule run on an entity and returns its key.
        /// </summary>
        protected long logEventActionStart(long autoEventKey, long actionKey, string entity, long entityKey)
        {
            d.RemoveParameters(false);
            d.AddParameter("@AutoEventKey", autoEventKey);
            d.AddParameter("@ActionKey", actionKey);
            d.AddParameter("@Entity", entity);
            d.AddParameter("@EntityKey", entityKey);
            d.ExecNonQuery("sptAutoEventActionInsert");
            return d.ReturnValue;
        }

        protected void logEventActionEnd(long eventActionKey, string errors, string result)
        {
            d.RemoveParameters(false);
            d.AddParameter("@AutoEventActionKey", eventActionKey);
            d.AddParameter("@Errors", errors);
            d.AddParameter("@Response", result);
            d.ExecNonQuery("sptAutoEventActionUpdate");
        }
    }
}
