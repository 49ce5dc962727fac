/*
 * Receives automation events from remote requests, either one at a time or as a batch, and routes
 * each one to project or task automation based on its scope. Both request entry points unpack
 * their parameters and pass them to the four-argument handleEvent. That method builds a key from
 * the scope, trigger and entity key, and it rejects repeats using the eventKeys map held on the
 * instance. Deduplication therefore lasts as long as the Automation object does.
 */
using System.Data;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;
using MELVOTRO.framework.commonObjects;

namespace MELVOTRO.framework.commonObjects
{
    public class Automation : RemoteObjectHandler
    {
        public ASObject handleEventList(ASObject request)
        {

            // If initRequest fails, the response is returned as it stands and no events are
            // processed.
            if (!initRequest(request))
            {
                return response;
            }

            List<ASObject> eventResponses = new List<ASObject>();

            WJsonSerializer serializer = new WJsonSerializer();
            // A null result skips the loop, so eventResponse becomes an empty list.
            List<ASObject> events = serializer.DeserializeArrayOfASObjects((object[])parms["eventList"]);

            if (events != null)
            {
                foreach (ASObject asEvent in events)
                {
                    // Each event goes through the same deduplication path as a single request, so
                    // a repeat within one batch gets an "already processed" error in its slot.
                    // Responses keep the order of the events.
                    eventResponses.Add(handleEvent(u.OverrideBlank(asEvent["scope"]),
                                                   u.OverrideBlank(asEvent["trigger"]),
                                                   u.OverrideBlank(asEvent["triggeringEntityKey"], 0, ""),
                                                   (ASObject)asEvent["eventData"]));
                }
            }

            response["eventResponse"] = eventResponses;

            return setResponse();
        }
        public ASObject handleEvent(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            string scope = u.OverrideBlank(parms["scope"]);
            string trigger = u.OverrideBlank(parms["trigger"]);
            long triggeringEntityKey = u.OverrideBlank(parms["triggeringEntityKey"], 0, "");
            ASObject data = (ASObject)parms["eventData"];

            response["eventResponse"] = handleEvent(scope, trigger, triggeringEntityKey, data);

            return setResponse();
        }

        public ASObject handleEvent(string scope, string trigger, long triggeringEntityKey, ASObject data)
        {
            ASObject eventResponse = new ASObject();

            // For example, scope "task", trigger "status" and key 42 give "task|status|42".
            string key = scope + "|" + trigger + "|" + triggeringEntityKey.ToString();

            // For task assignments, the key is extended with taskUserKey when that value is
            // positive, for example "task|assignments|42|7". Each assigned user on the same task
            // is then handled once.
            if (scope == "task" && trigger == "assignments")
            {
                EventData triggeringEventData = new EventData(data);

                if (triggeringEventData.otherData != null)
                {
                    if (u.OverrideBlank(triggeringEventData.otherData["taskUserKey"], 0, "") > 0)
                    {
                        key = key + "|" + triggeringEventData.otherData["taskUserKey"]?.ToString();
                    }
                }
            }

            // The key is recorded before dispatch, so events with unrecognized scopes, or events
            // whose handling later fails, still count as processed.
            if (eventKeys[key] != null)
            {
                EventResponse uniqueItemAlreadyProcessed = new EventResponse();
                uniqueItemAlreadyProcessed.scope = scope;
                uniqueItemAlreadyProcessed.addError("Unique item already processed: " + key, false);

                return uniqueItemAlreadyProcessed.toASObject();
            }
            else
            {
                eventKeys[key] = true;
            }


            // Scope is matched case-insensitively here, but the assignments check above is
            // case-sensitive. Other scopes return an empty ASObject.
            switch (scope.ToLower())
            {
                case "project":
                    ProjectAutomation projectAutomation = new ProjectAutomation(companyKey, userKey, userEmail, culture);
                    eventResponse = projectAutomation.handleEvent(trigger, triggeringEntityKey, data).toASObject();
                    break;

                case "task":
                    TaskAutomation taskAutomation = new TaskAutomation(companyKey, userKey, userEmail, culture);
                    // For the status trigger, triggeringEntityKey is treated as a project key, and
                    // every task row in that project is handled.
                    if (trigger == "status")
                    {
                        long projectKey = triggeringEntityKey;

                        d.RemoveParameters(false);
                        d.AddParameter("@ProjectKey", projectKey);
                        DataTable tasks = d.ExecuteDataTable("sptTaskGetList");
                        if (tasks != null)
                        {
                            foreach (DataRow task in tasks.Rows)
                            {
                                // eventResponse is overwritten on each row, so the returned value
                                // comes from the last row, or stays empty if there are no rows.
                                eventResponse = taskAutomation.handleEvent(trigger, u.OverrideNull(task["TaskKey"], 0), data).toASObject();
                            }
                        }
                    }
                    else
                    {
                        eventResponse = taskAutomation.handleEvent(trigger, triggeringEntityKey, data).toASObject();
                    }
                    break;
            }

            return eventResponse;
        }
        /// <summary>
        /// Maps each processed event key to true. Entries are never removed during the instance's
        /// lifetime.
        /// </summary>
        private ASObject eventKeys = new ASObject();
    }
}
