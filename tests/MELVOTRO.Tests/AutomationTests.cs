/*
 * Checks the project automation engine's rule matching and its error paths without a database.
 * Engine creates the engine and, by reflection, puts one project row into its private projectData
 * cache so project 9 needs no load. Matches builds a one-row rule table and invokes the private
 * ruleConditionsMet against that engine. The last two tests call public entry points and check
 * that missing rule tables or a missing database end in recorded errors and empty results.
 */
using System.Data;
using System.Reflection;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.framework.commonObjects;
using Xunit;

namespace MELVOTRO.Tests
{
    public class AutomationTests
    {
        // Project 9 of office 3 in status 7, as the engine caches it after its first load.
        static ProjectAutomation Engine()
        {
            ProjectAutomation pa = new ProjectAutomation(1, 2, "", 1033);
            DataTable projects = new DataTable();
            foreach (string c in new[] { "ProjectKey", "ProjectStatusKey", "OfficeKey" })
                projects.Columns.Add(c, typeof(long));
            DataRow project = projects.Rows.Add(9L, 7L, 3L);
            ((ASObject)typeof(ProjectAutomation).GetField("projectData", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(pa))[9L] = project;
            return pa;
        }

        static bool Matches(string trigger, string options, string conditions, string originalData, string newData)
        {
            DataTable rules = new DataTable();
            rules.Columns.Add("Options");
            rules.Columns.Add("Conditions");
            EventData e = new EventData(new ASObject { ["originalData"] = originalData, ["newData"] = newData });
            MethodInfo m = typeof(ProjectAutomation).GetMethod("ruleConditionsMet", BindingFlags.NonPublic | BindingFlags.Instance);
            // A new engine is built on each call, so no cached state carries over between checks.
            return (bool)m.Invoke(Engine(), new object[] { 9L, trigger, rules.Rows.Add(options, conditions), e });
        }

        [Fact]
        public void RulesMatchOnTheTriggerOptions()
        {
            // For status, the rule matches when an option's k equals the new value 7. For cf,
            // option order counts: with original value 12, [12,13] matches and [13,12] does not.
            // taskCompleted matches here without comparing values.
            Assert.True(Matches("status", "[{\"k\":4},{\"k\":7}]", "", "", "7"));
            Assert.False(Matches("status", "[{\"k\":4}]", "", "", "7"));
            Assert.True(Matches("cf", "[{\"k\":12},{\"k\":13}]", "", "12", ""));
            Assert.False(Matches("cf", "[{\"k\":13},{\"k\":12}]", "", "12", ""));
            Assert.True(Matches("taskCompleted", "[{\"k\":4}]", "", "", "7"));
        }

        [Fact]
        public void RulesMatchOnTheProjectConditions()
        {
            // The project's status is 7. In these cases value 1 acts as "equals" and value 0 as
            // "differs", and every condition must hold. Office 3 fails the office condition on
            // field 4, so the third rule fails.
            Assert.True(Matches("status", "", "{\"projectStatus\":[{\"field\":5,\"value\":0},{\"field\":7,\"value\":1}]}", "", ""));
            Assert.False(Matches("status", "", "{\"projectStatus\":[{\"field\":7,\"value\":0}]}", "", ""));
            Assert.False(Matches("status", "", "{\"projectStatus\":[{\"field\":7,\"value\":1}],\"office\":[{\"field\":4,\"value\":1}]}", "", ""));
        }

        [Fact]
        public void EventWithoutRuleTablesStopsWithAnError()
        {
            // No rule tables are available, so the event stops with a recorded error and an empty
            // rule list.
            EventResponse r = new ProjectAutomation(1, 2, "", 1033).handleEvent("status", 9, new ASObject());
            Assert.Equal("project", r.scope);
            Assert.Contains("Error retrieving rule targets", r.errors);
            Assert.Empty(r.rules);
        }

        [Fact]
        public void ActionStopsAtItsRunLogWithoutTheDatabase()
        {
            DataTable actions = new DataTable();
            actions.Columns.Add("ActionType");
            actions.Columns.Add("options");
            actions.Rows.Add("startDate", "{\"k\":\"add\",\"value\":1}");
            EventResponse r = new EventResponse();
            DataTable projects = new DataTable();
            projects.Columns.Add("ProjectKey", typeof(long));
            // With no database, the action fails while writing its run log. The error goes onto
            // the response, and no action data is added.
            Engine().performAction(r, projects.Rows.Add(9L), actions.DefaultView[0], new EventData(new ASObject()), 0);
            Assert.StartsWith("Error performing action", r.getErrorMessages(false));
            Assert.Empty(r.actionData);
        }
    }
}
