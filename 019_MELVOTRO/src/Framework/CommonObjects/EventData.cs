/*
 * Turns the result of handling one event into Fluorine ASObject maps. EventData reads three
 * entries of an incoming map. EventResponse is filled in by setEventData and its add methods,
 * which record rule matches, action items and two separate error lists. toASObject then builds the
 * outgoing map, after first moving action errors into the general error list. ActionItem and
 * RuleItem are plain records that are copied entry by entry.
 */
using System;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.framework.commonObjects
{
	/// <summary>
	/// Summary description for EventData.
	/// </summary>
	[System.Serializable()]
	public class EventData
	{
		//constructor
		public EventData(ASObject eventData)
		{
			GALTEVIO.Framework.Utilities util = new GALTEVIO.Framework.Utilities();

			// The ASObject is read through a Hashtable cast, so a missing key gives null before
			// OverrideBlank is applied.
			originalData = util.OverrideBlank(((System.Collections.Hashtable)eventData)["originalData"]);
			newData = util.OverrideBlank(((System.Collections.Hashtable)eventData)["newData"]);
			// The value is cast directly, so a missing entry leaves null, and a value of any other
			// type throws InvalidCastException.
			otherData = (ASObject)((System.Collections.Hashtable)eventData)["otherData"];
		}

		//data
		public string originalData = ""; //one object data which was triggered an event
		public string newData = ""; //other object data which was triggered an event
		public ASObject otherData = null; //include other data such as serialized arrays
	}


	[System.Serializable()]
	public class EventResponse
	{
		//constructor
		public EventResponse() { }

		//setter
		public void setEventData(string scope, string trigger, long triggeringEntityKey, ASObject eventData)
		{
			this.scope = scope;
			this.trigger = trigger;
			this.triggeringEntityKey = triggeringEntityKey;
			this.eventData = eventData;
		}

		//getter
		public ASObject toASObject()
		{
			// Action errors are moved into errors first, so the "errors" entry holds both kinds.
			// Because actionErrors is emptied, a second call does not add them again, which means
			// this getter changes the object's state.
			resetActionErrors();
			ASObject eventResponse = new ASObject();
			eventResponse["scope"] = scope;
			eventResponse["trigger"] = trigger;
			eventResponse["triggeringEntityKey"] = triggeringEntityKey;
			eventResponse["eventData"] = eventData;
			eventResponse["errors"] = errors;

			List<ASObject> aActionList = new List<ASObject>();
			ASObject eActionData;

			// Each ActionItem becomes its own map with the same six keys, kept in insertion order.
			foreach (ActionItem actionData in actionData)
			{
				eActionData = new ASObject();
				eActionData["ruleKey"] = actionData.ruleKey;
				eActionData["actionKey"] = actionData.actionKey;
				eActionData["actionType"] = actionData.actionType;
				eActionData["actionEntityKey"] = actionData.actionEntityKey;
				eActionData["message"] = actionData.message;
				eActionData["data"] = actionData.data;
				aActionList.Add(eActionData);
			}
			eventResponse["actionList"] = aActionList;

			// After noMatchingRules, the "rules" entry is left out and replaced by a message, even
			// if rule items were added.
			if (noRules)
			{
				eventResponse["message"] = "No rule targets matched the event data";
			}
			else
			{
				List<ASObject> aRules = new List<ASObject>();
				ASObject eRules;
				foreach (RuleItem ruleItem in rules)
				{
					eRules = new ASObject();
					eRules["ruleKey"] = ruleItem.ruleKey;
					eRules["conditionsMet"] = ruleItem.conditionsMet;
					aRules.Add(eRules);
				}
				eventResponse["rules"] = aRules;
			}

			return eventResponse;
		}

		//elements
		public string scope = "";
		public string trigger = "";
		public long triggeringEntityKey = 0;
		public ASObject eventData = null;
		/// <summary>
		/// Filled only through addRuleItem.
		/// </summary>
		public List<RuleItem> rules = new List<RuleItem>(); //key pair list of wfRuleKey/conditionsMet
		public List<string> errors = new List<string>(); //error strings
		public List<ActionItem> actionData = new List<ActionItem>(); //if rule action, then list rule/action data here
		public List<string> actionErrors = new List<string>(); //action error strings
		/// <summary>
		/// Set only by noMatchingRules and never cleared.
		/// </summary>
		private bool noRules = false;

		public void addActionItem(long ruleKey, long actionKey, string actionType, long actionEntityKey, string message, ASObject data = null)
		{
			ActionItem eActionItem = new ActionItem();
			eActionItem.ruleKey = ruleKey;
			eActionItem.actionKey = actionKey;
			eActionItem.actionType = actionType;
			eActionItem.actionEntityKey = actionEntityKey;
			eActionItem.message = message;
			eActionItem.data = data;
			actionData.Add(eActionItem);
		}

		/// <summary>
		/// conditionsMet defaults to true, so addRuleItem(5) records rule 5 as met.
		/// </summary>
		public void addRuleItem(long ruleKey, Boolean conditionsMet = true)
		{
			RuleItem eRuleItem = new RuleItem();
			eRuleItem.ruleKey = ruleKey;
			eRuleItem.conditionsMet = conditionsMet;
			rules.Add(eRuleItem);
		}

		public void noMatchingRules()
		{
			noRules = true;
		}

		/// <summary>
		/// isActionError chooses the list. Action errors stay separate until resetActionErrors
		/// runs.
		/// </summary>
		public void addError(string error, Boolean isActionError = false)
		{
			if (isActionError)
			{
				actionErrors.Add(error);
			}
			else
			{
				errors.Add(error);
			}
		}

		/// <summary>
		/// Joins with Environment.NewLine. An empty list gives an empty string, and ["a","b"] gives
		/// "a", a newline, then "b".
		/// </summary>
		public string getErrorMessages(Boolean getActionErrors = false)
		{
			if (getActionErrors)
			{
				 return string.Join(Environment.NewLine, actionErrors);
			}
			else
			{
				 return string.Join(Environment.NewLine, errors);
			}
		}

		/// <summary>
		/// For example, errors ["x"] with actionErrors ["y","z"] becomes errors ["x","y","z"] with
		/// actionErrors empty.
		/// </summary>
		public void resetActionErrors()
		{
			foreach (string err in actionErrors)
			{
				addError(err);
			}
			actionErrors = new List<string>();
		}
	}

	/// <summary>
	/// One rule action that toASObject serializes into the "actionList" entry.
	/// </summary>
	[System.Serializable()]
	public class ActionItem
	{
		public long ruleKey = 0;
		public long actionKey = 0;
		public string actionType = "";
		public long actionEntityKey = 0;
		public string message = "";
		public ASObject data = null;
	}

	/// <summary>
	/// One rule key and whether its conditions were met, serialized into the "rules" entry.
	/// </summary>
	[System.Serializable()]
	public class RuleItem
	{
		public long ruleKey = 0;
		public bool conditionsMet = false;
	}
}
