using System.Data;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.framework.commonObjects
{
    /// <summary>
    /// Automation for task events: finds the rules that target the task for the trigger and
    /// records each one as run, with its start and end in the run log.
    /// </summary>
    public class TaskAutomation : AutomationBase
    {
        public TaskAutomation(long companyKey, long userKey, string userEmail, int culture) : base(companyKey, userKey, userEmail, culture)
        {
        }

        public override EventResponse handleEvent(string trigger, long taskKey, ASObject data)
        {
            base.handleEvent(trigger, taskKey, data);
            response.scope = "task";
            response.setEventData("task", trigger, taskKey, data);

            d.RemoveParameters(false);
            d.AddParameter("@TaskKey", taskKey);
            d.AddParameter("@Event", trigger);
            DataTable rules = d.ExecuteDataTable("sptAutoRuleTargetGetTaskRules");
            if (rules == null || rules.Rows.Count == 0)
            {
                response.noMatchingRules();
                return response;
            }
            foreach (DataRow rule in rules.Rows)
            {
                long ruleKey = u.OverrideBlank(rule["RuleKey"], 0, "");
                if (ruleKey > 0)
                {
                    response.addRuleItem(ruleKey);
                    long autoEventKey = logAutoEventStart(ruleKey);
                    logAutoEventEnd(autoEventKey, response.getErrorMessages(false));
                }
            }
            return response;
        }
    }
}
