/*
 * Builds the answer to an MCP tools/list request as a list of tool descriptors, each made by
 * MakeTool from a tool name, a long description meant for the calling model, an array of parameter
 * schemas built by Prop, and the names of required parameters. Prop calls take a name, a
 * JSON-style type, a description and an optional required flag. Some calls add a fifth argument of
 * nested item schemas for array parameters, or a sixth argument listing allowed values. Each tool
 * is added either for every user or only when Admin or hasRight on the rights loaded at the start
 * returns true. Several related tools share one check inside a braced block, and the finished list
 * goes back through McpResult.
 */
using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// Answers the MCP tools/list request with every tool this user may call. The signed-in
        /// user's rights are checked once, while the list is built, so a tool the user lacks rights
        /// for is never listed. The result goes back under the same request id through McpResult.
        /// </summary>
        private string HandleToolsList(object id)
        {
            // Non-generic ArrayList, because the finished list is handed to the FluorineFx
            // ASObject as a plain object array. Tools are listed in the order they are added here.
            var tools = new ArrayList();
            // Rights are loaded for the calling user's key. Every gated tool below reads from this
            // one object, so it must be fully loaded before the first check.
            GALTEVIO.Framework.Rights userRights = new GALTEVIO.Framework.Rights(userKey, false);
            // Must run before any Admin or hasRight check below, so that those checks see the
            // user's full set of rights.
            userRights.loadAllRights();

            // Listed for every user, with no rights check here. All parameters are optional, so
            // the required array is empty. The description tells the caller that a single
            // projectNumber means single lookup, while any date filter switches to list mode.
            tools.Add(MakeTool("get_project_summary",
                "Get a summary of one or more projects. Provide projectNumber for a single project, or use clientId / projectType / projectStatus / filter to retrieve lists. Each result includes a plain-integer projectKey that can be reused as a stable project identifier in other queries.",
                new[] {
                    Prop("projectNumber", "string", "Project number (e.g. P-1001). Required for single lookup."),
                    Prop("clientId", "string", "Filter by client ID or name."),
                    Prop("projectType", "string", "Filter by project type name."),
                    Prop("projectStatus", "string", "Filter by project status."),
                    Prop("projectManager", "string", "Scope to projects managed by this PM (UserID, email, or full name)."),
                    Prop("accountManager", "string", "Scope to projects for this account manager (UserID, email, or full name)."),
                    Prop("filter", "string", "Predefined filter: 'over_budget', 'behind_schedule', or 'near_overbudget'."),
                    Prop("closeDateStart", "string", "Filter to projects with a ProjectCloseDate on or after this date (YYYY-MM-DD). Time is ignored. Triggers list mode."),
                    Prop("closeDateEnd", "string", "Filter to projects with a ProjectCloseDate on or before this date (YYYY-MM-DD, inclusive). Time is ignored. Triggers list mode."),
                    Prop("includeClosed", "integer", "1 = include closed projects. Default 0 (open only). Closed projects are excluded by default, so set this to 1 whenever searching by closeDateStart/closeDateEnd — a project's close date is normally set when it's closed."),
                },
                new string[] { }));

            // Listed for every user. Any project-level restriction is described to the caller
            // only; it is not applied here. The red and yellow margin defaults (20 and 35) are
            // stated in the text alone, so the two must be changed together with the code that
            // applies them.
            tools.Add(MakeTool("get_project_margin",
                "Return project profit margin (revenue billed minus net cost, lifetime to date) for one project or a filtered list, with each row flagged by severity. grossMargin = billed revenue − net cost (labor at cost rate + expenses/vouchers at cost); grossMarginPct is margin over billed revenue. Also returns budget-cost variance (costVsBudgetPct) and unbilled WIP. Use this for the project margin / profitability section of an agency brief — 'over budget' (cost vs budget) is NOT the same as low margin (profit), and this tool gives the profit view. Flags: margin_negative / over_budget / margin_low / margin_watch / near_budget / unbilled_wip / healthy. Respects GL-company and project-assignment security (prjAccessAny grants all projects).",
                new[] {
                    Prop("projectNumber", "string", "Single project (e.g. P-1001). Omit for a list."),
                    Prop("clientId", "string", "Filter by client CustomerID or name."),
                    Prop("projectType", "string", "Filter by project type name."),
                    Prop("projectStatus", "string", "Filter by project status (ID or name)."),
                    Prop("projectManager", "string", "Scope to projects managed by this PM (UserID, email, or full name)."),
                    Prop("accountManager", "string", "Scope to projects for this account manager (UserID, email, or full name)."),
                    Prop("includeClosed", "integer", "1 = include closed projects. Default 0 (open only)."),
                    Prop("minRevenue", "number", "Only return projects billed at or above this amount."),
                    Prop("redMarginPct", "number", "Margin % at/below which severity is red. Default 20."),
                    Prop("yellowMarginPct", "number", "Margin % at/below which severity is yellow. Default 35."),
                },
                new string[] { }));

            // riskType is the only required parameter. It is marked required in its Prop and also
            // named in the required array, and the two must stay in step. Its enum lists the same
            // three values the description explains, so adding a risk type means updating both.
            tools.Add(MakeTool("get_projects_at_risk",
                "Return projects flagged as at-risk, filtered by riskType. 'over_budget' = actual gross cost over budget (incl. approved change orders); 'behind_schedule' = projects with an open tracked task past its planned completion date; 'near_overbudget' = 85-100% of budget consumed (never overlaps over_budget). Optionally scope to one PM or account manager.",
                new[] {
                    Prop("riskType", "string", "Which at-risk set to return.", true, null,
                        new[] { "over_budget", "behind_schedule", "near_overbudget" }),
                    Prop("projectManager", "string", "Scope to projects managed by this PM (UserID, email, or full name)."),
                    Prop("accountManager", "string", "Scope to projects for this account manager (UserID, email, or full name)."),
                },
                new[] { "riskType" }));

            // Listed for every user. The date window defaults (today to +7 days) are stated in
            // text only.
            tools.Add(MakeTool("get_assignments",
                "Return task assignments within a date range. By default returns assignments for the current user. Use 'person' to look up assignments for a specific staff member by name, email, or UserID. Use 'departmentName', 'officeName', or 'serviceName' to find assignments across a group of people.",
                new[] {
                    Prop("startDate", "string", "Start date (YYYY-MM-DD). Defaults to today."),
                    Prop("endDate", "string", "End date (YYYY-MM-DD). Defaults to +7 days."),
                    Prop("predecessorsComplete", "integer", "1 = only tasks whose predecessors are done (default). 0 = all tasks."),
                    Prop("person", "string", "Filter by a specific person: accepts full name, email address, or UserID login."),
                    Prop("departmentName", "string", "Filter assignments to all users in this department (partial name match)."),
                    Prop("officeName", "string", "Filter assignments to all users in this office (partial name match)."),
                    Prop("serviceName", "string", "Filter assignments to users whose default services include this service name or code."),
                },
                new string[] { }));

            // Each gated tool below follows the same pattern: Admin alone is enough, otherwise the
            // named right must be present. Without the right, the tool is left out of the list
            // entirely rather than listed and then refused.
            if (userRights.Admin || userRights.hasRight("traffic_viewstaff", true))
                tools.Add(MakeTool("get_resource_availability",
                    "Return resource / staff availability for scheduling within a date range.",
                    new[] {
                        Prop("startDate", "string", "Start date (YYYY-MM-DD). Defaults to today."),
                        Prop("endDate", "string", "End date (YYYY-MM-DD). Defaults to +7 days."),
                    },
                    new string[] { }));

            // projectNumber is flagged required both in its Prop and in the required array. Keep
            // the two in step whenever a parameter's required status changes.
            if (userRights.Admin || userRights.hasRight("prjviewtasks", true))
                tools.Add(MakeTool("get_schedule_details",
                    "Return full schedule details (tasks + assignments) for a project.",
                    new[] {
                        Prop("projectNumber", "string", "Project number to retrieve.", true),
                        Prop("userID", "string", "Optional: filter tasks to this user ID / email / name."),
                    },
                    new[] { "projectNumber" }));

            // Gated on the fileAccess right. The description also tells the caller about file
            // security settings, but that is not applied here.
            if (userRights.Admin || userRights.hasRight("fileAccess", true))
                tools.Add(MakeTool("get_project_files",
                    "Return the list of files attached to a project (respects file security settings).",
                    new[] {
                        Prop("projectNumber", "string", "Project number to retrieve files for.", true),
                    },
                    new[] { "projectNumber" }));

            // Both entity and entityID are required. The long description lists every entity value
            // the caller may pass and the identifier expected for each, so supporting a new entity
            // means extending this text too.
            if (userRights.Admin || userRights.hasRight("useActivities", true))
                tools.Add(MakeTool("get_conversations",
                    "Return diary conversations the current user has access to. Conversations attach to many entity types through tActivityLink, so the preferred filter is entity + entityID, where entityID is the business identifier for that entity: entity='Project' + entityID=<ProjectNumber> (e.g. 'AB-2344-22'); entity='Opportunity' + entityID=<LeadID>; entity='Company' + entityID=<CustomerID, VendorID, or company name>; entity='Campaign' + entityID=<CampaignID>; entity='Voucher' + entityID=<vendor InvoiceNumber>; entity='Invoice' + entityID=<InvoiceNumber>; entity='Contact' + entityID=<full name or email>; entity='User' + entityID=<full name or email, for an internal staff member>. For a project, pass entity='Project' and entityID=<project number, e.g. 'AB-2344-22'>. Access is enforced per entity (ACCESS_DENIED if the user lacks access to the record). Returns a nested thread structure: conversations[] are root conversations (newest first), each with a replies[] array (oldest first). Each message includes createdByName and createdByEmail (who logged the activity). entity and entityID are required.",
                    new[] {
                        Prop("entity", "string", "Entity type the conversation is attached to: 'Project', 'Opportunity', 'Company', 'Campaign', 'Voucher', 'Invoice', 'Contact', or 'User'. Required.", true),
                        Prop("entityID", "string", "Business identifier for the entity (ProjectNumber, LeadID, CustomerID/VendorID/name, CampaignID, InvoiceNumber, or contact/user full name/email). Required.", true),
                        Prop("startDate", "string", "Return conversations on or after this date (YYYY-MM-DD). Optional."),
                        Prop("endDate", "string", "Return conversations on or before this date (YYYY-MM-DD). Optional."),
                        Prop("maxRows", "integer", "Maximum rows to return (default 500)."),
                    },
                    new[] { "entity", "entityID" }));

            // Listed only to holders of prjedittasks, the same right that gates reassign_task
            // below. projectNumber is the only schema-required field. The rule that either taskID
            // or taskName must be given is stated in the description only.
            if (userRights.Admin || userRights.hasRight("prjedittasks", true))
                tools.Add(MakeTool("add_task",
                    "Add or update a task inside a project, with optional assignments and predecessors. To update an existing task, identify it with taskID or taskName (either works — taskID is preferred when known since task names aren't guaranteed unique; an ambiguous taskName match returns an error asking for taskID instead). taskName is only required when creating a new task.",
                    new[] {
                        Prop("projectNumber", "string", "Project number. Required.", true),
                        Prop("taskName", "string", "Task name / title. Required to create a new task. For an update, identifies the task if taskID isn't given, and renames it if taskID is given."),
                        Prop("taskID", "string", "Task ID. Identifies the task to update; auto-generated for new tasks. Either taskID or taskName is required."),
                        Prop("description", "string", "Task description."),
                        Prop("parentTaskID", "string", "Parent summary task ID."),
                        Prop("planStart", "string", "Planned start date (YYYY-MM-DD)."),
                        Prop("planComplete", "string", "Planned completion date (YYYY-MM-DD)."),
                        Prop("planDuration", "integer", "Duration in working days."),
                        Prop("estHours", "number", "Total estimated hours, shared evenly by the assignedTo entries that don't give their own hours (minus any hours those entries do give). Ignored when assignedTo is omitted or every entry has its own hours."),
                        Prop("assignedTo", "array", "Assignments to add to the task. Each entry needs a user, a service, or both: user only -> the person's default service is used; service only -> an unassigned service line (no person yet); both -> that person on that service. Every user and service is resolved before anything is saved — an unknown or ambiguous name fails the whole call with the candidate matches listed, so retry with the full name / user ID / service code. Adds new assignment lines every time: an already-assigned user listed again gets a second line. The result's \"assignments\" array shows what each entry resolved to (serviceSource: supplied / userDefault / none).", false,
                        new[] { Prop("user", "string", "User ID or name (exact match preferred, otherwise a unique partial name match)."), Prop("service", "string", "Service code or name (exact match preferred, otherwise a unique partial name match). Omit to use the user's default service."), Prop("hours", "number", "Hours for this assignment. Omit to take a share of estHours.") }),
                        Prop("predecessorTaskIDs", "string", "Comma-separated predecessor task IDs."),
                        Prop("comments", "string", "Task comments."),
                        Prop("trackBudget", "integer", "Set to 1 to track budget/expenses on this task, 0 to disable. Cannot be 1 if any ancestor or descendant already tracks budget. Cannot be disabled if transactions are tied to the task or its constraint is Duration of Project."),
                        Prop("trafficComments", "array", "Per-user Traffic Comments to set on this task's assignments (tTaskUser.ADescription — shown as \"Traffic Comments\" in the UI). Works on add or update. If the user named isn't already assigned to the task, they're assigned first (same lookup as assignedTo) and the comment is set on that new assignment. Use this instead of assignedTo when you only want to set/change a comment on an assignment that already exists — putting an already-assigned user back in assignedTo creates a duplicate assignment line.", false,
                        new[] { Prop("user", "string", "User ID or name. Required.", true), Prop("comments", "string", "Traffic comment text for this user's assignment. Empty string clears it.") }),
                    },
                    new[] { "projectNumber" }));

            // The right string names two rights separated by a comma. How hasRight reads that list
            // is left to the Rights class.
            if (userRights.Admin || userRights.hasRight("prjnotes,useActivities", true))
                tools.Add(MakeTool("add_activity",
                    "Add an activity (note / diary entry) linked to a project, opportunity, company, or contact.",
                    new[] {
                        Prop("projectNumber", "string", "Project number to link to."),
                        Prop("taskID", "string", "Task ID within the project."),
                        Prop("opportunityID", "string", "Opportunity / lead ID to link to."),
                        Prop("companyName", "string", "Company name or customer ID."),
                        Prop("contactName", "string", "Contact name or email."),
                        Prop("subject", "string", "Activity subject/title."),
                        Prop("body", "string", "Activity message body."),
                        Prop("activityDate", "string", "Activity date (YYYY-MM-DD). Defaults to now."),
                        Prop("emailTo", "string", "Comma/semicolon-separated recipients."),
                        Prop("assignedTo", "string", "User to assign the activity to (name, email, or UserID). Defaults to the requesting user."),
                    },
                    new string[] { }));

            // All four parameters are required, both in their Props and in the required array.
            if (userRights.Admin || userRights.hasRight("prjedittasks", true))
                tools.Add(MakeTool("reassign_task",
                    "Reassign a task from one user to another. fromUser may also be a contact (e.g. a placeholder like 'Lead Designer') on the task; toUser must be an employee user. Names that match more than one person return an error - use email or user ID to disambiguate.",
                    new[] {
                        Prop("projectNumber", "string", "Project number containing the task.", true),
                        Prop("taskID", "string", "Task ID to reassign.", true),
                        Prop("fromUser", "string", "User or contact name / email / user ID to remove.", true),
                        Prop("toUser", "string", "User ID / name to assign.", true),
                    },
                    new[] { "projectNumber", "taskID", "fromUser", "toUser" }));

            // Upsert keyed on projectNumber plus subject, so both are required. Changing the
            // subject therefore creates a new To Do rather than renaming one.
            if (userRights.Admin || userRights.hasRight("prjEditToDos", true))
                tools.Add(MakeTool("add_update_todo",
                    "Add or update a To Do item on a project. Matches on project number and subject — if a To Do with the same subject already exists on the project it is updated, otherwise a new one is created. Use this to track action items, follow-ups, or tasks that need to be completed. Requires the prjEditToDos security right. Set completed=1 to mark the To Do as done. Optionally assign to a person by name.",
                    new[] {
                        Prop("projectNumber", "string", "Project number the To Do belongs to. Required.", true),
                        Prop("subject", "string", "Subject / title of the To Do. Used to match for upsert. Required.", true),
                        Prop("notes", "string", "Additional detail or description for the To Do. Optional."),
                        Prop("activityDate", "string", "Due date for the To Do (YYYY-MM-DD). Defaults to today if omitted. Optional."),
                        Prop("completed", "number", "Set to 1 to mark the To Do as completed, 0 for incomplete (default). Optional."),
                        Prop("assignedUserName", "string", "Person to assign the To Do to. Pass the person's full name (e.g. 'Jane Smith'), login/user ID, or email address. The server resolves this to a user. If no unique match is found the To Do is saved without an assignee and a warning is returned. Optional."),
                    },
                    new[] { "projectNumber", "subject" }));

            // Read access to spec sheets is gated separately from the edit tools below. A user may
            // hold prjviewspecs without prjeditspecs.
            if (userRights.Admin || userRights.hasRight("prjviewspecs", true))
                tools.Add(MakeTool("get_spec_sheets",
                    "Return spec sheets (creative briefs, specifications) attached to a project, lead, project request, or campaign. Spec sheets contain structured specification data created in Workamajig. Provide the entity type and its human-readable number/ID to retrieve the list. Supported entity types: Project (use projectNumber), Lead or Leads (use LeadID), ProjectRequest (use RequestID), Campaign (use CampaignID). For Project entities, GL company restriction and project assignment security are enforced. Results are sorted by displayOrder then subject and include: specID, subject, version, status, draftMode, description, createdByDate, dateUpdated.",
                    new[] {
                        Prop("entity", "string", "Entity type: Project, Lead, Leads, ProjectRequest, or Campaign. Required.", true),
                        Prop("entityNumber", "string", "The entity's human-readable number or ID (e.g. project number, LeadID, RequestID, CampaignID). Required.", true),
                    },
                    new[] { "entity", "entityNumber" }));

            // One prjeditspecs check gates all three spec-sheet tools in this block. They are
            // listed or hidden together.
            if (userRights.Admin || userRights.hasRight("prjeditspecs", true))
            {
                // Takes no parameters. The empty object[] is typed explicitly because new[] { }
                // cannot infer an element type from no elements.
                tools.Add(MakeTool("get_spec_sheet_templates",
                    "Return the spec sheet templates (field sets) available to add to a project in this company — the same list shown in the desktop 'add spec sheet' picker. Unlike get_spec_sheets (which returns spec sheets already attached to an entity), this returns the reusable templates that COULD be added, each with its full list of fields. For fields with a fixed set of choices (displayType Radio Button/6, Dropdown/7, Multiple Checkbox/10, Select List/13), the available options are returned as an 'options' array parsed from the field's pipe-delimited value list. No parameters are required — results are scoped to the caller's company.",
                    new object[] { },
                    new string[] { }));

                // Only entity and entityNumber are schema-required. The rule of exactly one of
                // specSheetType or specSheetID, and subject being required on create, is stated in
                // text only, because this schema cannot express either-or.
                tools.Add(MakeTool("add_update_spec_sheet",
                    "Add a new spec sheet to a Project or Campaign, or update one that's already there. Create vs update: pass specSheetType (a template name from get_spec_sheet_templates, e.g. 'Photography') PLUS subject to add a new spec sheet; pass specSheetID (the SpecID or full 'PREFIX-123' ID of an existing spec sheet on that same entity, as returned by get_spec_sheets) to update it instead. Exactly one of specSheetType / specSheetID is required — never both. subject is required when adding a new spec sheet (specSheetType alone is not enough); it is optional when updating and left unchanged if omitted. Use fields to set custom field values on the spec sheet — each item needs 'name' (the field's caption, from get_spec_sheet_templates) and 'value'. Unknown field names are skipped with a warning returned in fieldWarnings. Call get_spec_sheet_templates first to see which fields on the template are marked required=true, and include all of them in fields — the save is REJECTED outright (nothing is created/updated) if any required field has no value coming in from this call and no value already saved from before. The error lists exactly which required field(s) are missing so you can retry with them included. Set draftMode=1 to save without sending notifications or creating a new revision.",
                    new[] {
                        Prop("entity", "string", "Entity type the spec sheet belongs to: Project or Campaign. Required.", true),
                        Prop("entityNumber", "string", "The project number or campaign ID the spec sheet is (or will be) attached to. Required.", true),
                        Prop("specSheetType", "string", "Template name to create a new spec sheet from (see get_spec_sheet_templates). Required when specSheetID is not provided; do not pass alongside specSheetID."),
                        Prop("specSheetID", "string", "ID of an existing spec sheet on this entity to update, e.g. '12' or 'PHOTO-12' (see get_spec_sheets). Required to update instead of create; do not pass alongside specSheetType."),
                        Prop("subject", "string", "Spec sheet subject/title. Required when creating (specSheetType provided, no specSheetID) — a create call with no subject is rejected. Optional when updating; left unchanged if omitted."),
                        Prop("description", "string", "Spec sheet description. Left unchanged when updating if omitted."),
                        Prop("draftMode", "integer", "1=save as draft (no notifications/new revision), 0=normal (default). Left unchanged when updating if omitted."),
                        Prop("fields", "array", "List of custom field values to set. Each item must have 'name' (the field caption as shown in get_spec_sheet_templates) and 'value' (the new value as a string). Unknown field names are skipped with a warning returned in fieldWarnings. Must include every field the template marks required=true or the whole save is rejected."),
                    },
                    new[] { "entity", "entityNumber" }));

                // Both project numbers are required. The rule that source and destination must
                // differ is stated in the description only.
                tools.Add(MakeTool("copy_spec_sheets",
                    "Copy all approved spec sheets from one project to another EXISTING project, including each spec sheet's saved custom field VALUES (not just its template/structure). Use this for project-to-project copies where the destination project already exists — for a copy that happens as part of creating a brand-new project, use add_update_project's copyProjectNumber/copySpecs instead. Each copied spec sheet becomes a new spec sheet on the destination project with its own independent copy of the field-set values (editing one afterward does not affect the other). Spec sheets with no custom field set attached on the source are skipped and reported as such.",
                    new[] {
                        Prop("sourceProjectNumber", "string", "Project number to copy spec sheets FROM. Required.", true),
                        Prop("destProjectNumber", "string", "Project number to copy spec sheets TO. Must already exist and be different from sourceProjectNumber. Required.", true),
                    },
                    new[] { "sourceProjectNumber", "destProjectNumber" }));
            }

            // Listed for every user; no rights check is made here. projectName and clientID are
            // required on both create and update, because the schema cannot express
            // required-on-create-only.
            tools.Add(MakeTool("add_update_project",
                "Create a new project or update an existing project using AI-friendly text parameters (customer ID, user ID, etc. instead of database keys). Create vs update: if projectNumber is provided and exists, the project is updated; otherwise a new project is created. Use copyProjectNumber to create a new project by copying structure from an existing project; set copyEstimate=0 to skip copying the estimate; set doNotCopyAssignments=1 to skip copying team assignments. Custom fields (customFields) are validated and saved on BOTH create and update (and on copy-create, against the copy source's field set): any custom field marked Required on the company's Project field set must end up with a value (either passed in now, or already present on the record) or the whole call fails with an error before anything is saved — no partial save happens.",
                new[] {
                    Prop("projectName", "string", "Project name. Required.", true),
                    Prop("clientID", "string", "Client customer ID. Required.", true),
                    Prop("projectNumber", "string", "Project number. If exists, updates; if not, creates new."),
                    Prop("projectStatusID", "string", "Project status ID."),
                    Prop("projectTypeName", "string", "Project type name."),
                    Prop("clientDivisionID", "string", "Client division ID."),
                    Prop("clientProductID", "string", "Client product ID."),
                    Prop("officeID", "string", "Office ID."),
                    Prop("glCompanyID", "string", "GL Company ID."),
                    Prop("classID", "string", "Class ID."),
                    Prop("copyProjectNumber", "string", "Project number to copy from."),
                    Prop("copyEstimate", "integer", "Copy estimate: 0=no, 1=yes (default 1)."),
                    Prop("estimateInternalApproverUserID", "string", "Estimate approver user ID."),
                    Prop("accountManagerUserID", "string", "Account manager user ID."),
                    Prop("teamName", "string", "Team name."),
                    Prop("leadID", "string", "Lead/opportunity ID."),
                    Prop("projectColor", "string", "Project color (hex code)."),
                    Prop("modelYear", "string", "Model year."),
                    Prop("campaignID", "string", "Campaign ID (the campaign number). On update, changing the campaign without passing campaignSegment clears the project's segment."),
                    Prop("campaignSegment", "string", "Campaign segment name. Must be an existing segment of the campaign given in campaignID (or, on update with no campaignID, the project's current campaign); otherwise the call fails."),
                    Prop("template", "integer", "Is template: 0=no, 1=yes (default 0)."),
                    Prop("opportunity", "integer", "Is opportunity: 0=no, 1=yes (default 0)."),
                    Prop("projectManagerUserID", "string", "Project manager user ID."),
                    Prop("doNotCopyAssignments", "integer", "Don't copy assignments: 0=copy, 1=skip (default 0)."),
                    Prop("copySpecs", "integer", "Copy spec sheets from copyProjectNumber: 1=yes (default), 0=no. Only applies when creating a new project via copyProjectNumber."),
                    Prop("statusNotes", "string", "Project status notes. StatusNotesUpdated is stamped with the current UTC date automatically whenever this value changes."),
                    Prop("customFields", "array", "Optional list of custom field values to set. Each item must have 'name' (the field caption as shown in get_project_summary) and 'value' (the new value as a string). Unknown field names are skipped with a warning returned in customFieldWarnings. Required custom fields with no value (new or existing) cause the whole call to fail.")
                },
                new[] { "projectName", "clientID" }));

            // Listed for every user, even though the description says the prjEditCampaign right is
            // needed. That requirement is not checked here.
            tools.Add(MakeTool("add_update_campaign",
                "Create a new campaign or update an existing campaign using AI-friendly text parameters (client ID/name, user ID, etc. instead of database keys). Requires the prjEditCampaign right (or administrator). Create vs update: if campaignID is provided and exists, the campaign is updated; otherwise a new campaign is created. Three campaignAdd security-group preferences (set per company, overridable per security group) are enforced: ManualID — when on, campaignID is required to create a campaign; when off, any campaignID you pass is ignored and one is generated automatically. This only applies when creating a campaign. ShowAccountManager / ShowProjectManager — when off, accountManagerUserID / projectManagerUserID you pass are ignored (returned as warnings) ONLY when creating a new campaign; on update, the account/project manager can always be changed regardless of this preference. StartDateEndDateRequired — when on, both startDate and endDate must be provided as valid dates when creating a campaign. On update, they are optional — omit either one and its existing value is left unchanged. In general, any optional field omitted on an update leaves that field's existing value unchanged; it is not cleared out. Separately, the company-wide RequireOffice preference (tPreference, not a campaignAdd setting) is enforced on BOTH create and update: if it is on, the campaign must end up with an office set — pass officeID on create, or on update either pass officeID or make sure the campaign already has one. Custom fields (customFields) are validated and saved on BOTH create and update: any custom field marked Required on the company's Campaign field set must end up with a value (either passed in now, or already present on the record from a prior save) or the whole call fails with an error before anything is saved — no partial save happens.",
                new[] {
                    Prop("campaignName", "string", "Campaign name. Required.", true),
                    Prop("clientID", "string", "Client customer ID or company name. Required.", true),
                    Prop("campaignID", "string", "Campaign ID. If it matches an existing campaign, updates it; if not, creates a new one. Required on create only when the ManualID preference is turned on."),
                    Prop("description", "string", "Campaign description. If omitted on update, the existing description is left unchanged."),
                    Prop("objective", "string", "Campaign objective. If omitted on update, the existing objective is left unchanged."),
                    Prop("startDate", "string", "Campaign start date (e.g. YYYY-MM-DD). Required on create if the StartDateEndDateRequired preference is on. On update, omit to leave the existing start date unchanged."),
                    Prop("endDate", "string", "Campaign end date (e.g. YYYY-MM-DD). Required on create if the StartDateEndDateRequired preference is on. On update, omit to leave the existing end date unchanged."),
                    Prop("accountManagerUserID", "string", "Account manager user ID, email, or full name. On create, only honored if the ShowAccountManager preference is on; on update, always honored."),
                    Prop("projectManagerUserID", "string", "Project manager user ID, email, or full name. On create, only honored if the ShowProjectManager preference is on; on update, always honored."),
                    Prop("officeID", "string", "Office ID. Required (on both create and update) if the company's RequireOffice preference is turned on and the campaign has no office set. If omitted on update, the existing office is left unchanged."),
                    Prop("active", "integer", "Active: 0=no, 1=yes (default 1 on create; preserved on update)."),
                    Prop("customFields", "array", "Optional list of custom field values to set. Each item must have 'name' (the field caption, as shown on the campaign's custom fields tab) and 'value' (the new value as a string). Unknown field names are skipped with a warning returned in customFieldWarnings. Required custom fields with no value (new or existing) cause the whole call to fail.")
                },
                new[] { "campaignName", "clientID" }));

            // Viewing another user's calendar needs further rights, which the description names.
            // Only calUseCalendar gates whether the tool is listed at all.
            if (userRights.Admin || userRights.hasRight("calUseCalendar", true))
                tools.Add(MakeTool("get_calendar_events",
                    "Return calendar events for the current user (or another user) within a date range. When userName is supplied, returns that user's calendar instead — requires either the admineditusercalendar security right or folder-level view/edit access granted via the calendar security settings.",
                    new[] {
                        Prop("startDate", "string", "Start date (YYYY-MM-DD)."),
                        Prop("endDate", "string", "End date (YYYY-MM-DD)."),
                        Prop("userName", "string", "Optional. Name, login, or email of another user whose calendar to retrieve. Requires admineditusercalendar right or folder-level calendar access."),
                    },
                    new string[] { }));

            // Listed for every user with an empty required array. The rule of projectNumber, or
            // else entity plus entityID, is stated in text only.
            tools.Add(MakeTool("get_action_log",
                "Return action log entries for a Workamajig record within an optional date range. Caller supplies EITHER projectNumber OR entity + entityID (one or the other; if entity is supplied, entityID is also required). projectNumber returns ALL action log entries linked to the project via vActionLog.ProjectKey — including actions on related Estimates, Vouchers, Tasks, etc. — not just rows where Entity='Project'. Passing entity='Project' + entityID=<ProjectNumber> is equivalent to passing projectNumber. Supported entity values and the entityID expected for each: Project (ProjectNumber), Contact (full name or email), Company (CustomerID, VendorID, or CompanyName — covers both clients and vendors), Invoice (client InvoiceNumber), Vendor Invoice (vendor InvoiceNumber), Payment (CheckNumber), Receipt (DepositID), Lead (full name or email — leads are people in tUserLead), Opportunity (LeadID — opportunities live in tLead). Any other entity value returns INVALID_VALUE 'This entity is currently not supported.' Record-level access is gated by spCheckAccess in both modes. Date range defaults to one year back through one year forward.",
                new[] {
                    Prop("entity", "string", "Entity type. One of: Project, Contact, Company, Invoice, Vendor Invoice, Payment, Receipt, Lead, Opportunity. Required when projectNumber is not supplied."),
                    Prop("entityID", "string", "Business identifier for the entity (see description for the field expected per entity). Required when entity is supplied."),
                    Prop("projectNumber", "string", "Alternate scope. Returns all actions linked to the project (Estimates, Vouchers, Tasks, etc.)."),
                    Prop("startDate", "string", "Start of date range (YYYY-MM-DD). Defaults to one year ago."),
                    Prop("endDate", "string", "End of date range (YYYY-MM-DD). Defaults to one year from now."),
                    Prop("maxRows", "integer", "Maximum rows to return (default 500)."),
                },
                new string[] { }));

            // Listed for every user; searchTerm is the only input and is required.
            tools.Add(MakeTool("search_everything",
                "Global full-text search across projects, contacts, companies, invoices, and more.",
                new[] {
                    Prop("searchTerm", "string", "Text to search for.", true),
                },
                new[] { "searchTerm" }));

            // Listed for every user, since it only returns items waiting on the caller. The
            // entityKey it returns is passed unchanged into approve_item.
            tools.Add(MakeTool("get_items_to_approve",
                "Return items waiting for the current user's approval, grouped by entity type. Results are returned as sections — each section has a sectionName, entityType, resultCount, and a results array. The entityKey in each result is encrypted and should be passed directly to approve_item.",
                new[] {
                    Prop("entity", "string", "Optional entity type filter (e.g. 'tExpenseEnvelope', 'tTimeSheet'). Omit to return all pending approval types."),
                },
                new string[] { }));

            // Listed for every user. The approver-or-administrator rule is stated in the
            // description only. Supporting a new entity type means adding it to this description's
            // list.
            tools.Add(MakeTool("approve_item",
                "Approve a single item that is awaiting the current user's approval. Use get_items_to_approve first to retrieve the entityType and entityKey values for each pending item. Supported entity types: tExpenseEnvelope (expense reports), tTimeSheet (timesheets), tPurchaseOrder (purchase/insertion/broadcast orders), tVoucher (vendor invoices), tVoucherCC (credit card charges), tEstimate (estimates and change orders — internal then external stage), tReviewDeliverable (digital art proofs), tRequest (project requests), tChange (change requests), tBillingApprove (billing worksheets awaiting final approval), tBilling (billing worksheets in review — submits them for approval), tJournalEntry (journal entries), tForecast (revenue forecasts), tForm (tracking forms — closes the form), tInvoice (client invoices). Security is enforced: you must be the assigned approver or an administrator.",
                new[] {
                    Prop("entityType", "string", "Entity type from get_items_to_approve (e.g. 'tExpenseEnvelope', 'tTimeSheet'). Required.", true),
                    Prop("entityKey", "string", "Encrypted entity key from get_items_to_approve. Required.", true),
                    Prop("approvalComments", "string", "Optional comments to record with the approval."),
                    Prop("withChanges", "integer", "For tReviewDeliverable only: 1 = approve with changes requested, 0 = approve as-is (default 0)."),
                },
                new[] { "entityType", "entityKey" }));

            // submit_expense_envelope and add_expense_receipt share the billinguseexpenses check
            // but are gated one at a time. The prjedittasks tools work the same way.
            if (userRights.Admin || userRights.hasRight("billinguseexpenses", true))
                tools.Add(MakeTool("submit_expense_envelope",
                    "Submit an expense envelope for approval. The envelope must be in Unsubmitted or Rejected status and must contain at least one receipt. If the submittedByUserName is the expense approver for the envelope owner, the envelope is automatically set to Approved. Returns the new status (Submitted or Approved).",
                    new[] {
                        Prop("envelopeNumber", "string", "Expense envelope number to submit (e.g. 'EXP-1009'). Required.", true),
                        Prop("submittedByUserName", "string", "UserID, email, or full name of the person submitting the envelope. Defaults to the calling user when omitted. Used to determine auto-approval."),
                        Prop("approvalComments", "string", "Optional comments to include with the submission (e.g. reason for resubmission after rejection)."),
                    },
                    new[] { "envelopeNumber" }));

            // expenseDate and actualCost are required. actualCost is a string, per its example
            // '125.50', rather than a number.
            if (userRights.Admin || userRights.hasRight("billinguseexpenses", true))
                tools.Add(MakeTool("add_expense_receipt",
                    "Add an expense receipt to an existing expense envelope, or auto-create a new Unsubmitted envelope if none is specified. Returns the new receipt key and the envelope number it was added to. Users may always add receipts to their own Unsubmitted envelopes; adding to another user's envelope requires the billingviewallexpense right. Receipts cannot be added to Submitted, Approved, or Rejected envelopes.",
                    new[] {
                        Prop("expenseDate", "string", "Date of the expense (YYYY-MM-DD). Required.", true),
                        Prop("actualCost", "string", "Actual cost of the expense (e.g. '125.50'). Required.", true),
                        Prop("itemCode", "string", "Expense item code from the expense item catalog (e.g. 'MEALS', 'TRAVEL'). Must be an active expense type (ItemType = 3). Required when the RequireItems system preference is enabled."),
                        Prop("envelopeNumber", "string", "Expense envelope number to add the receipt to (e.g. 'EXP-1009'). Leave empty to auto-create a new envelope."),
                        Prop("description", "string", "Short description of the expense (max 100 characters)."),
                        Prop("projectNumber", "string", "Project number to link this receipt to (e.g. 'PRJ-2024-001')."),
                        Prop("taskID", "string", "Task ID within the project to link this receipt to."),
                        Prop("billable", "integer", "1 if this expense is billable to the client, 0 if not (default 0)."),
                        Prop("billableCost", "string", "Billable amount if different from actual cost."),
                        Prop("comments", "string", "Additional notes about the expense."),
                        Prop("paperReceipt", "integer", "1 if a paper receipt exists, 0 if not (default 0)."),
                    },
                    new[] { "expenseDate", "actualCost" }));

            // Listed when either of the two comma-separated rights is held, or for Admin.
            if (userRights.Admin || userRights.hasRight("acct_ar_invoicesummary,billingviewclientinvoice", true))
                tools.Add(MakeTool("get_billing_status",
                    "Return invoice billing status with optional filters.",
                    new[] {
                        Prop("client", "string", "Client name or customer ID filter."),
                        Prop("invoiceNumber", "string", "Specific invoice number to retrieve."),
                        Prop("asOfDate", "string", "Calculate status as of this date (YYYY-MM-DD)."),
                        Prop("openOnly", "integer", "1 = open invoices only (default). 0 = all."),
                    },
                    new string[] { }));

            // The rights list here must match the one named in the description's "Requires …"
            // sentence, so the caller sees the same rule that gates the listing.
            if (userRights.Admin || userRights.hasRight("acct_ar_invoicesummary,acct_ar_invoicelineitemsummary,acct_ar_salesjournal,acct_ar_aging,acct_client_gl_pl_ytd", true))
                tools.Add(MakeTool("get_revenue_by_item",
                    "Return billed revenue grouped by service / item over a trailing window. Used for sales-brief, top-sellers / slow-movers analysis, and 'what's actually billing?' insight on the agency mix. Source is vProjectTransPO — the unified view of billable activity across labor, expense reports, media charges, vouchers, and open orders. Filter is DateBilled in window. Rows where InvoiceLineKey > 0 are on real invoices; InvoiceLineKey = 0 are fixed-fee 'marked billed' rows (work delivered under a fixed-fee invoice that doesn't have a line-level detail). Both count as revenue here. Each row is keyed by (itemType, itemKey) since LABOR refers to tService.ServiceKey and other types refer to tItem.ItemKey. Revenue GL account is resolved: tService.GLAccountKey for LABOR, tItem.SalesAccountKey for everything else. Returns three blocks: `meta` (window, comparisonWindow, currency, totalRevenue, priorTotalRevenue, totalRevenueDelta, itemCount), `items[]` (rank, itemType, itemKey, itemID, itemName, revenueAccountNumber/Name, revenue, priorRevenue, revenueDelta, percentOfTotal, priorPercentOfTotal, percentDelta, transactionCount, projectCount, clientCount, invoicedCount, fixedFeeCount, currency, mixedCurrency, flag, severity), and `warnings[]`. Per-row flags (priority): top_seller (rank ≤ 3) → green; growing (delta > +20%) → green; declining (delta < -15%) → yellow; slow_mover (< 1% of total AND bottom quartile) → yellow. Default window: trailing 3 months ending today, auto-compared to prior 3 months. Requires acct_ar_invoicesummary, acct_ar_invoicelineitemsummary, acct_ar_salesjournal, acct_ar_aging, or acct_client_gl_pl_ytd. Admins bypass.",
                    new[] {
                        Prop("startDate", "string", "Window start (YYYY-MM-DD). Defaults to endDate − trailingMonths."),
                        Prop("endDate", "string", "Window end (YYYY-MM-DD). Defaults to asOfDate (today)."),
                        Prop("priorStartDate", "string", "Optional explicit prior-window start."),
                        Prop("priorEndDate", "string", "Optional explicit prior-window end. Must pair with priorStartDate."),
                        Prop("asOfDate", "string", "Reference date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("trailingMonths", "integer", "Window length when start/end omitted. Default 3."),
                        Prop("includeComparison", "integer", "1 = auto-compute prior-trailing-N window. Default 1."),
                        Prop("clientID", "string", "tCompany.CustomerID to scope to one client."),
                        Prop("projectID", "string", "tProject.ProjectNumber to scope to one project."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("itemType", "string", "Filter to one source type: 'LABOR', 'EXPRPT', 'MEDIA', 'VOUCHER', 'OPENORDER'."),
                        Prop("topN", "integer", "Max items to return. Default 50."),
                        Prop("minRevenue", "string", "Decimal string. Drop items with revenue below this in the current window."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled."),
                    },
                    new string[] { }));

            // Same gate as get_revenue_by_item, minus acct_ar_invoicelineitemsummary. The HHI
            // bands given (below 1500, 1500 to 2500, above 2500) are text only.
            if (userRights.Admin || userRights.hasRight("acct_ar_invoicesummary,acct_ar_salesjournal,acct_ar_aging,acct_client_gl_pl_ytd", true))
                tools.Add(MakeTool("get_customer_concentration",
                    "Return billed-revenue concentration by client over a trailing window. Used for QBR-style risk analysis: 'what % of revenue comes from our top customers?' and 'is concentration growing or shrinking?' Source is tInvoice (Approved + by default Posted only); advance-bill invoices are excluded by default (they're prepayments, not earned revenue). Defaults to trailing 12 months with automatic prior-12 comparison. Returns three blocks: `meta` (window, comparisonWindow, currency, totalRevenue, priorTotalRevenue, totalRevenueDelta, clientCount, hhi, priorHHI, concentrationLevel — 'low'/'moderate'/'high' per HHI < 1500 / 1500-2500 / > 2500), and `clients[]` ranked by revenue desc with rank, clientID, clientName, revenue, priorRevenue, revenueDelta, percentOfTotal, priorPercentOfTotal, percentDelta, severity (per redThresholdPct/yellowThresholdPct), flag (concentration_high / concentration_medium / concentration_growing / revenue_falling). When parentClientID is supplied, scopes to that parent and its child clients. Otherwise rolls each client up to its tCompany.ParentCompanyKey (or itself if no parent) so a parent organization's revenue isn't fragmented across subsidiaries. Requires acct_ar_invoicesummary, acct_ar_salesjournal, acct_ar_aging, or acct_client_gl_pl_ytd (admins bypass). GL company security enforced when tPreference.RestrictToGLCompany is set.",
                    new[] {
                        Prop("startDate", "string", "Window start (YYYY-MM-DD). Defaults to endDate − trailingMonths."),
                        Prop("endDate", "string", "Window end (YYYY-MM-DD). Defaults to asOfDate (today)."),
                        Prop("priorStartDate", "string", "Optional explicit prior-window start. Auto-derived when includeComparison=1 and not supplied."),
                        Prop("priorEndDate", "string", "Optional explicit prior-window end. Must be supplied together with priorStartDate."),
                        Prop("asOfDate", "string", "Reference date for default-window derivation (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("trailingMonths", "integer", "Length of the trailing window when startDate/endDate are omitted. Default 12."),
                        Prop("includeComparison", "integer", "1 = auto-compute prior-trailing-N window when explicit prior dates not given. Default 1."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("parentClientID", "string", "Scope to one parent client + its children. When set, no further parent rollup is applied."),
                        Prop("topN", "integer", "Maximum clients to return. Default 50."),
                        Prop("minPercent", "string", "Decimal string. Only return clients at or above this % of total (e.g. '1.0' for 1%+)."),
                        Prop("redThresholdPct", "string", "Per-client % at or above which severity='red'. Decimal string. Default '20.0'."),
                        Prop("yellowThresholdPct", "string", "Per-client % at or above which severity='yellow'. Decimal string. Default '10.0'."),
                        Prop("includeAdvanceBills", "integer", "1 = include advance-bill invoices in revenue. Default 0 (recommended for revenue view)."),
                        Prop("postedOnly", "integer", "1 = posted invoices only (matches GL revenue). Default 1. 0 = include unposted approved invoices."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled. Default = home currency."),
                    },
                    new string[] { }));

            // Both window dates are required. Default maxRows is 250; pagination runs through
            // cursor as a row offset.
            if (userRights.Admin || userRights.hasRight("acct_gl_trailbal,acct_gl_balsheet,acct_gl_pl_ytd", true))
                tools.Add(MakeTool("get_transaction_register",
                    "Return every posted GL transaction in a date range, joined to its GL account, with per-row review flags for month-end close worklists. Source is tTransaction. Each row carries account info (AccountNumber, AccountName, AccountType), source-document context (entity + entityKey + reference for drill-down), memo, native debit/credit, home-currency amount, and severity flags. Flags computed server-side: 'reversed' (Reversed=1) → red; 'uncategorized' (account name/number matches %uncategor%, %suspense%, or %ask my accountant%) → yellow; 'review_blank' (manual JE with empty memo AND empty reference) → yellow. Pass flagsOnly=1 to get just the worklist of rows needing review. Sorted severity desc → date desc → key desc so the urgent rows are on page 1. Returns three blocks: `meta` (window, currency, totalDebits, totalCredits, totalNet, rowCount, truncated, nextCursor, reversedCount, uncategorizedCount, reviewBlankCount), `transactions[]`, and `warnings[]`. Default maxRows=250 because a single month can return thousands of rows; use cursor/maxRows for pagination. Requires acct_gl_trailbal, acct_gl_balsheet, or acct_gl_pl_ytd (admins bypass). GL company security via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set. All filters accept string IDs (AccountNumber, GLCompanyID, CustomerID, ProjectNumber) and an entity-name string for source filter.",
                    new[] {
                        Prop("startDate", "string", "Period start (YYYY-MM-DD). Required.", true),
                        Prop("endDate", "string", "Period end (YYYY-MM-DD). Required.", true),
                        Prop("glAccountID", "string", "tGLAccount.AccountNumber to filter to a single GL account."),
                        Prop("accountType", "integer", "Single AccountType code (e.g. 40 Income, 41 Expense, 50 COGS, 10 Bank, 11 AR, 20 AP)."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("clientID", "string", "tCompany.CustomerID to filter transactions for one client."),
                        Prop("projectID", "string", "tProject.ProjectNumber to filter transactions for one project."),
                        Prop("entity", "string", "Source-entity filter: 'tInvoice', 'tVoucher', 'tCheck', 'tJournalEntry', 'tPayment', etc."),
                        Prop("minAmount", "string", "Decimal string. |Debit|+|Credit| minimum (filters out pennies). e.g. '100.00'."),
                        Prop("includeReversed", "integer", "1 = include reversed entries (default). 0 = drop them."),
                        Prop("flagsOnly", "integer", "1 = return only rows with a non-null flag (close-of-month worklist mode). Default 0."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled. Default = home currency."),
                        Prop("maxRows", "integer", "Pagination ceiling. Default 250 — registers can be huge."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new[] { "startDate", "endDate" }));

            // The 1099 threshold defaults of $600 and $400 appear only in the text. Changing a
            // default means editing both the description and thresholdAmount/nearThresholdAmount.
            if (userRights.Admin || userRights.hasRight("acct_ap_payjournal,acct_ap_listing,acct_ap_aging,acct_gl_trailbal", true))
                tools.Add(MakeTool("get_vendor_payments",
                    "Return total payments per vendor over a window, with optional 1099 / W-9 review flags. Source is tPayment (AP cash disbursements; includes employee expense reimbursements that flow through the standard envelope→voucher→payment path). Voided payments are excluded by the standard convention. Two main modes via `contractorsOnly`: (1) contractorsOnly=0 (default) returns every vendor paid in the window — use for AP cash-out summaries, vendor concentration on the AP side, and year-end audit. (2) contractorsOnly=1 narrows to 1099-eligible payees (tCompany.Type1099 <> 0) — use for tax-prep 1099-NEC candidate lists. Returns three blocks: `meta` (window, totalPaid, contractorCount, candidateCount1099 = contractors ≥ threshold, missingW9Count, nearThresholdCount), `vendors[]` (vendorID, vendorName, is1099Eligible, type1099, box1099, hasW9, totalPaid, paymentCount, lastPaymentDate, flag, severity), and `warnings[]`. Per-vendor flags (only set for 1099-eligible payees): missing_w9_over_threshold (red), over_1099_threshold (yellow), near_1099_threshold (yellow), missing_w9 (yellow). Defaults to calendar YTD (Jan 1 of asOfDate's year through asOfDate) — 1099s report on calendar year regardless of fiscal year. Threshold defaults to $600 (IRS 1099-NEC); near-threshold to $400 for the watch list. Both are tunable. Requires acct_ap_payjournal, acct_ap_listing, acct_ap_aging, or acct_gl_trailbal (admins bypass). GL company security via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set.",
                    new[] {
                        Prop("startDate", "string", "Window start (YYYY-MM-DD). Defaults to Jan 1 of asOfDate's year (calendar YTD)."),
                        Prop("endDate", "string", "Window end (YYYY-MM-DD). Defaults to asOfDate."),
                        Prop("asOfDate", "string", "Reference date for default-window derivation. Defaults to today UTC."),
                        Prop("vendorID", "string", "tCompany.VendorID to filter to a single vendor."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("contractorsOnly", "integer", "1 = only 1099-eligible payees (Type1099 <> 0). Default 0 = all vendors."),
                        Prop("aboveThresholdOnly", "integer", "1 = drop vendors with totalPaid below thresholdAmount. Default 0."),
                        Prop("thresholdAmount", "string", "Decimal string. 1099 reporting threshold. Default '600.00'."),
                        Prop("nearThresholdAmount", "string", "Decimal string. Lower bound of the near-threshold watch list. Default '400.00'."),
                        Prop("postedOnly", "integer", "1 = posted payments only (default). 0 = include unposted."),
                        Prop("maxRows", "integer", "Pagination ceiling on `vendors[]`. Default 250."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new string[] { }));

            // The widest rights gate in the file: any one of eight financial rights lists this
            // tool.
            if (userRights.Admin || userRights.hasRight("acct_gl_balsheet,acct_gl_trailbal,acct_gl_pl_ytd,acct_ar_aging,acct_ar_invoicesummary,billingviewclientinvoice,acct_ap_aging,acct_ap_payjournal", true))
                tools.Add(MakeTool("get_dashboard",
                    "One-call financial pulse for the business owner. Returns headlines across cash, AR, AP, revenue, pipeline, and pending approvals in a single round trip — saves the LLM from dispatching 6+ parallel calls for Monday-brief / Friday-brief / business-pulse type workflows. Returns: `cash` (totalBalance, priorTotalBalance, totalDelta, accountCount, overdrawnCount, severity), `ar` (totalOpen, overdueAmount, seriousOverdueAmount, openInvoiceCount, overdueInvoiceCount, severity, 5-row buckets array, top-5 topOverdue invoices), `ap` (mirror shape, vendor-grain), `revenue` (mtdRevenue + priorMtdRevenue + mtdDelta, ytdRevenue + priorYtdRevenue + ytdDelta, severity), `pipeline` (openTotal, openWeighted, openCount, newInWindow, closedWonInWindow, closedWonAmountInWindow, severity), `urgent` (pendingApprovalCount — items waiting on the calling user), and `meta` (asOf, currency, all derived date windows). Default windows are derived from asOfDate: cash WoW delta uses cashCompareDaysBack days back (default 7); revenue compares MTD to prior calendar month and YTD to prior calendar year; pipeline 'this period' uses pipelineWindowDays (default 7). This is the BRIEF — headlines only. For per-record drill-in use get_ar_aging, get_overdue_invoices, get_corporate_pl, get_cash_position, get_ap_aging, get_customer_concentration, get_transaction_register, or get_vendor_payments. Requires any major financial right (admins bypass): acct_gl_balsheet, acct_gl_trailbal, acct_gl_pl_ytd, acct_ar_aging, acct_ar_invoicesummary, billingviewclientinvoice, acct_ap_aging, acct_ap_payjournal. GL company security via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set.",
                    new[] {
                        Prop("asOfDate", "string", "Reference date for all derived windows (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company across every section."),
                        Prop("pipelineWindowDays", "integer", "'This period' window for new + closed-won counts. Default 7."),
                        Prop("cashCompareDaysBack", "integer", "Days back for the cash-delta comparison. Default 7 (WoW). Use 30 for MoM."),
                        Prop("lowCashThreshold", "string", "Decimal string. Total cash at or below this triggers yellow severity. Default '25000.00'."),
                    },
                    new string[] { }));

            // windowDays sizes are cumulative, and each must be no larger than horizonDays. For
            // example, '30,60,90' with horizon 90 is valid, but '30,120' is not.
            if (userRights.Admin || userRights.hasRight("acct_gl_cashprojection,acct_gl_balsheet,acct_gl_trailbal", true))
                tools.Add(MakeTool("get_cash_forecast",
                    "Return a forward cash projection across configurable windows (default 30/60/90 days). Modeled on spRptCashProjection's predicates: starting cash from bank accounts (AccountType=10), expected AR receipts from open invoices with (DueDate + lag) inside the horizon, expected AP outflows from open vouchers due in the horizon, plus caller-supplied known obligations (payroll, rent, etc.) as JSON. Lag model is a single global offset: caller can pass delayReceiptsBy (days), or the SP derives it from the average days-late across the last N months of paid invoices (tBillingPayment → tCheck). Per-customer lag is a future enhancement. Each window returns startingCash, expectedInflows, expectedOutflows, knownObligations, netChange, endingCash, endingCashLow + endingCashHigh (confidence band ± confidenceBandPct of inflows), counts, severity, and flag. Severity per window: negative_cash (red) → endingCashLow < 0; payroll_risk (red) → endingCashLow < 25% of starting; tight (yellow) → endingCash < 50% of starting; healthy (green). Returns four blocks: `meta` (asOf, currency, startingCash, horizonDays, lagAppliedDays, derivedLagDays, totals), `windows[]`, `risks[]` (top 8 by impact — combines window-level alarms, top-3 payables, top-3 receivables), and `warnings[]`. Known obligations JSON: [{\"date\":\"YYYY-MM-DD\",\"amount\":22000,\"description\":\"Payroll\"}, ...]. Used by cash-flow-snapshot, month-heads-up, and plan-payroll skills. Requires acct_gl_cashprojection, acct_gl_balsheet, or acct_gl_trailbal. Admins bypass. GL company security via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set.",
                    new[] {
                        Prop("asOfDate", "string", "Reference date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("horizonDays", "integer", "Longest projection horizon in days. Default 90."),
                        Prop("windowDays", "string", "Comma-separated cumulative window sizes. Default '30,60,90'. Each must be ≤ horizonDays."),
                        Prop("delayReceiptsBy", "string", "Integer string. Override the global AR lag (days). Omit to derive from history."),
                        Prop("lagHistoryMonths", "integer", "Months of paid-invoice history used to derive the global lag. Default 6."),
                        Prop("knownObligations", "string", "JSON array of caller-known outflows: [{\"date\":\"...\",\"amount\":N,\"description\":\"...\"}]."),
                        Prop("confidenceBandPct", "string", "Decimal string. Band width as % of expected inflows. Default '15.0'."),
                        Prop("postStatus", "integer", "1 = posted only (default, matches GL). 0 = include unposted."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled."),
                    },
                    new string[] { }));

            // Default compare is 7 days back. priorAsOfDate, when given, overrides
            // compareDaysBack.
            if (userRights.Admin || userRights.hasRight("acct_gl_balsheet,acct_gl_trailbal,acct_gl_cashprojection", true))
                tools.Add(MakeTool("get_cash_position",
                    "Return current cash on hand across all Bank GL accounts (tGLAccount.AccountType = 10). Each row is one bank account with balance, prior balance, and delta. Returns a `meta` block with the as-of date, total cash, prior total, total delta, and a totalSeverity ('red' = overdrawn, 'yellow' = below threshold, 'green' = healthy). Per-account rows include accountNumber, accountName, currency, balance, priorBalance, delta, severity, flag. Amounts are summed in the main home currency (per the sptGLAccountGetBalance convention). For native per-account currency display, a future v2 enhancement. Default comparison is 7 days back (WoW delta) — pass priorAsOfDate or compareDaysBack to change. Requires acct_gl_balsheet, acct_gl_trailbal, or acct_gl_cashprojection (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set.",
                    new[] {
                        Prop("asOfDate", "string", "Balance as-of date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("priorAsOfDate", "string", "Optional explicit prior date for delta. Overrides compareDaysBack if supplied."),
                        Prop("compareDaysBack", "integer", "Days back for the prior-period comparison when priorAsOfDate is omitted. Default 7 (WoW)."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("includeInactive", "integer", "1 to include inactive bank accounts. Default 0."),
                        Prop("minBalanceThreshold", "string", "Decimal string. Balances at or below this trigger yellow severity. Default '5000.00'."),
                    },
                    new string[] { }));

            // Default postStatus here is 0, meaning unposted invoices are included.
            // get_vendor_payments and get_cash_forecast default their posted flags to 1.
            if (userRights.Admin || userRights.hasRight("acct_ar_aging,acct_ar_invoicesummary,billingviewclientinvoice", true))
                tools.Add(MakeTool("get_overdue_invoices",
                    "Return a collections-prioritized list of past-due AR invoices, one row per invoice. Use this for invoice-chase workflows, the 'who do we need to call?' question, or any drill-in past the get_ar_aging client-level rollup. Each row includes invoiceNumber, dueDate, daysOverdue, openAmount, client + contact + AM/PM, and server-computed bucket / flag / severity so the consumer doesn't re-derive thresholds. Path-1 math: openAmount = InvoiceTotalAmount − AmountReceived − RetainerAmount. Filters to Posted, Approved invoices with a positive balance past due. Sorted severity desc → openAmount desc → daysOverdue desc so the urgent rows are on page 1. Requires acct_ar_aging / acct_ar_invoicesummary / billingviewclientinvoice rights (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set. All filters accept string IDs (CustomerID, ProjectNumber, GLCompanyID) — never integer keys.",
                    new[] {
                        Prop("asOfDate", "string", "As-of date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("clientID", "string", "tCompany.CustomerID (or CompanyName) to filter to a single client."),
                        Prop("projectID", "string", "tProject.ProjectNumber to filter to a single project."),
                        Prop("projectManager", "string", "Scope to invoices for clients of projects this person is PM on (UserID, email, or full name)."),
                        Prop("accountManager", "string", "Scope to invoices for clients of projects this person is AM on (UserID, email, or full name)."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company. Subject to user GL-company access."),
                        Prop("minDaysOverdue", "integer", "Minimum days past due (default 1 = anything overdue). Use 30 for 'serious only.'"),
                        Prop("maxDaysOverdue", "integer", "Optional upper bound — useful for excluding very old write-offs (e.g. cap at 365)."),
                        Prop("minOpenAmount", "string", "Optional minimum exposure filter as a decimal string (e.g. '500.00')."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled. Default = home currency."),
                        Prop("postStatus", "integer", "0 = include unposted (default), 1 = posted invoices only."),
                        Prop("maxRows", "integer", "Pagination ceiling on `invoices[]`. Default 100 (collections lists run short)."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new string[] { }));

            // Bucket bounds work like this: days1=30, days2=60, days3=90 gives buckets 0–30,
            // 31–60, 61–90 and 91+.
            if (userRights.Admin || userRights.hasRight("acct_ar_aging", true))
                tools.Add(MakeTool("get_ar_aging",
                    "Return accounts receivable aged into the four standard buckets (0–days1, days1+1–days2, days2+1–days3, days3+). The first bucket INCLUDES invoices not yet due (current is not reported separately). Rolled up to ONE ROW PER CLIENT — invoice-level detail is intentionally not returned (too noisy for financial analysis briefs). Use get_billing_status for per-invoice drill-in. Returns three blocks: a `summary[]` with one row per bucket (openAmount + clientCount [number of clients with a balance in the bucket] + severity; five rows: four buckets plus total), a `clients[]` list (clientKey, clientID, clientName, bucket0_30, bucket31_60, bucket61_90, bucket90Plus, totalOpen, flag, severity, currency), and a `meta` block (asOf, currency, window, rowCount, truncated, nextCursor). Use this for cash position briefs and any 'who owes us money' question. Requires the acct_ar_aging right (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set. All filters accept string IDs (CustomerID, ProjectNumber, GLCompanyID, GL AccountNumber) — never integer keys.",
                    new[] {
                        Prop("asOfDate", "string", "Aging as-of date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("clientID", "string", "tCompany.CustomerID (or CompanyName) of a single client to filter to."),
                        Prop("parentClientID", "string", "tCompany.CustomerID of a parent client; returns the parent + all its child clients."),
                        Prop("projectID", "string", "tProject.ProjectNumber to filter invoices to a single project."),
                        Prop("projectManager", "string", "Scope to clients of projects this person is PM on (UserID, email, or full name)."),
                        Prop("accountManager", "string", "Scope to clients of projects this person is AM on (UserID, email, or full name)."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company. Subject to user GL-company access."),
                        Prop("arAccountID", "string", "GL Account Number (tGLAccount.AccountNumber where AccountType=11) to filter to one AR account."),
                        Prop("agingDateOption", "integer", "Aging column: 1=InvoiceDate (default), 2=PostingDate, 3=DueDate."),
                        Prop("days1", "integer", "Upper bound of bucket 1 in days. Default 30."),
                        Prop("days2", "integer", "Upper bound of bucket 2 in days. Default 60."),
                        Prop("days3", "integer", "Upper bound of bucket 3 in days. Default 90. Anything above is bucket 4 (90+)."),
                        Prop("minDaysOverdue", "integer", "Only return invoices at least this many days past the chosen aging date."),
                        Prop("postStatus", "integer", "0 = include unposted (default), 1 = posted invoices only (for GL reconciliation)."),
                        Prop("includeAdvBill", "integer", "1 to include unapplied advance billings as rows. Default 0."),
                        Prop("includeReceipts", "integer", "1 to include unapplied receipts as rows. Default 0."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled. Default = home currency."),
                        Prop("maxRows", "integer", "Pagination ceiling on `clients[]`. Default 500."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new string[] { }));

            // Lacks billingviewclientinvoice compared with get_overdue_invoices' list, but adds
            // acct_client_gl_pl_ytd.
            if (userRights.Admin || userRights.hasRight("acct_ar_aging,acct_ar_invoicesummary,acct_client_gl_pl_ytd,billingviewclientinvoice", true))
                tools.Add(MakeTool("get_client_health",
                    "Return a per-client health / strategic-value matrix — the client risk view for a CEO brief. For each client (rolled up to its parent company) over a trailing window vs the prior equal window: billed-revenue trend, share of total revenue, project-volume trend (new projects started), lifetime gross margin %, open AR + slow-pay signal (aged 60+ balance, oldest open invoice age), and a scope signal (approved change-order $ + count of over-budget open projects). Each row carries a server-computed severity and flag (revenue_declining / slow_pay / margin_low / delivery_risk / volume_declining / revenue_softening / healthy). Use to spot at-risk key clients and where the owner should personally intervene. Requires acct_ar_aging / acct_ar_invoicesummary / acct_client_gl_pl_ytd (admins bypass). GL-company security enforced when RestrictToGLCompany is set.",
                    new[] {
                        Prop("asOfDate", "string", "Window end (YYYY-MM-DD). Defaults to today."),
                        Prop("trailingMonths", "integer", "Window length in months when start/end omitted. Default 12."),
                        Prop("startDate", "string", "Explicit window start (YYYY-MM-DD). Overrides trailingMonths."),
                        Prop("endDate", "string", "Explicit window end (YYYY-MM-DD). Defaults to asOfDate."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("topN", "integer", "Max clients to return (ranked by revenue). Default 50."),
                        Prop("minRevenue", "number", "Only return clients billed at or above this in the window."),
                    },
                    new string[] { }));

            // A worked example of the formula: open AR 300,000 ÷ revenue 450,000 over 90 days × 90
            // gives a DSO of 60, which is yellow at the default thresholds.
            if (userRights.Admin || userRights.hasRight("acct_ar_aging,acct_ar_invoicesummary,billingviewclientinvoice", true))
                tools.Add(MakeTool("get_dso",
                    "Return Days Sales Outstanding — the average number of days to collect billed revenue. DSO = open AR ÷ billed revenue over a trailing window × window days. Open AR = InvoiceTotalAmount − AmountReceived − RetainerAmount on posted, non-advance invoices with a positive balance as of the date. Returns a single `dso` block (dso, priorDso, dsoDelta, endingAR, trailingRevenue, severity, flag) with a prior-window comparison. Severity: red ≥75 days, yellow ≥60, green else (thresholds tunable). Use this for the AR/collections health line of a CFO brief. Requires acct_ar_aging / acct_ar_invoicesummary / billingviewclientinvoice (admins bypass). GL-company security enforced when RestrictToGLCompany is set.",
                    new[] {
                        Prop("asOfDate", "string", "As-of date (YYYY-MM-DD). Defaults to today."),
                        Prop("revenueWindowDays", "integer", "Trailing window (days) for the revenue denominator. Default 90."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("includeComparison", "integer", "1 = compute prior-window DSO (default). 0 = skip."),
                        Prop("redDSO", "integer", "DSO at/above which severity is red. Default 75."),
                        Prop("yellowDSO", "integer", "DSO at/above which severity is yellow. Default 60."),
                    },
                    new string[] { }));

            // Both window dates are required. Revenue, COGS and Expense map to the account types
            // given in the text.
            if (userRights.Admin || userRights.hasRight("acct_gl_pl_ytd", true))
                tools.Add(MakeTool("get_financial_targets",
                    "Return budgeted financial targets (Revenue, COGS, Expense, NetIncome) for a date window from the GL budget, with optional GL actuals and variance. The budget is a 12-month template; each calendar month in the window is mapped to a fiscal month via the company's fiscal-year-start (tPreference.FirstMonth). Revenue = GL AccountType 40/41, COGS = 50, Expense = 51/52. Defaults to the active budget; pass budgetName to pick a specific one. If the name isn't found or multiple budgets are active, the response's warnings[] lists the available budget names to choose from — re-call with the right budgetName. Use categories[Revenue].budgetedAmount as the revenue target for vs-target KPIs and pipeline-coverage ratio (weighted pipeline ÷ target). Requires acct_gl_pl_ytd (admins bypass). GL-company security enforced when RestrictToGLCompany is set.",
                    new[] {
                        Prop("startDate", "string", "Window start (YYYY-MM-DD). Required.", true),
                        Prop("endDate", "string", "Window end (YYYY-MM-DD). Required.", true),
                        Prop("budgetName", "string", "Budget name to use. Omit for the active budget. If unknown, call once and read warnings[] for the available names."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("includeActual", "integer", "1 = also return GL actuals + variance (default). 0 = budget only."),
                    },
                    new[] { "startDate", "endDate" }));

            // AP defaults agingDateOption to 3 (DueDate), whereas AR defaults to 1 (InvoiceDate).
            if (userRights.Admin || userRights.hasRight("acct_ap_aging", true))
                tools.Add(MakeTool("get_ap_aging",
                    "Return accounts payable aged into the four standard buckets (0–days1, days1+1–days2, days2+1–days3, days3+). The first bucket INCLUDES vouchers not yet due (current is not reported separately). Rolled up to ONE ROW PER VENDOR — voucher-level detail is intentionally not returned (too noisy for financial-analysis briefs). Returns three blocks: a `summary[]` with one row per bucket (openAmount + vendorCount [number of vendors with a balance in the bucket] + severity; five rows: four buckets plus total), a `vendors[]` list (vendorKey, vendorID, vendorName, bucket0_30, bucket31_60, bucket61_90, bucket90Plus, totalOpen, flag, severity, currency), and a `meta` block (asOf, currency, window, rowCount, truncated, nextCursor). Use this for cash position briefs, vendor-payment planning, and any 'who do we owe?' question. AP defaults to DueDate aging (agingDateOption=3) — 'current' here means 'not yet due to pay,' not 'recently invoiced.' Requires the acct_ap_aging right (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set. All filters accept string IDs (VendorID, GLCompanyID, GL AccountNumber) — never integer keys.",
                    new[] {
                        Prop("asOfDate", "string", "Aging as-of date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("vendorID", "string", "tCompany.VendorID (or CompanyName) of a single vendor to filter to."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company. Subject to user GL-company access."),
                        Prop("apAccountID", "string", "GL Account Number (tGLAccount.AccountNumber where AccountType=20) to filter to one AP account."),
                        Prop("agingDateOption", "integer", "Aging column: 1=InvoiceDate, 2=PostingDate, 3=DueDate (default for AP)."),
                        Prop("days1", "integer", "Upper bound of bucket 1 in days. Default 30."),
                        Prop("days2", "integer", "Upper bound of bucket 2 in days. Default 60."),
                        Prop("days3", "integer", "Upper bound of bucket 3 in days. Default 90. Anything above is bucket 4 (90+)."),
                        Prop("minDaysOverdue", "integer", "Only return vouchers at least this many days past the chosen aging date."),
                        Prop("postStatus", "integer", "0 = include unposted (default), 1 = posted vouchers only (for GL reconciliation)."),
                        Prop("includePayments", "integer", "1 to include unapplied payments as rows. Default 0."),
                        Prop("currencyID", "string", "Filter to a single currency when multi-currency is enabled. Default = home currency."),
                        Prop("maxRows", "integer", "Pagination ceiling on `vendors[]`. Default 500."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new string[] { }));

            // Only acct_gl_pl_ytd gates this corporate P&L. get_financial_targets uses the same
            // gate.
            if (userRights.Admin || userRights.hasRight("acct_gl_pl_ytd", true))
                tools.Add(MakeTool("get_corporate_pl",
                    "Return the corporate Profit & Loss statement for a date range. Includes every active GL income/COGS/expense account (rolled up to parents by the engine) plus synthetic subtotal rows (Gross Profit, Net Operating Income, Net Income) computed server-side so callers never recompute totals. Optionally takes a prior-period range to return `priorPeriodAmount` alongside `amount` on every row — enables MoM/QoQ/YoY deltas without a second tool call. Returns three blocks: `meta` (asOf, window, comparisonWindow, currency, basis, isGLCHomeCurrency), `lines[]` (one row per GL account + 3 subtotal rows; accountKey, accountNumber, accountName, accountType, section, parentAccountKey, level, displayOrder, isRollup, isEBITDA, amount, priorPeriodAmount). Section wire strings: Income, COGS, GrossProfit (subtotal), OtherIncome, Expense, NetOperating (subtotal), OtherExpense, NetIncome (subtotal). Requires the acct_gl_pl_ytd right (admins bypass). GL company security is enforced by the engine. All filters are comma- or pipe-separated string IDs (GLCompanyID, OfficeID, ClassID, DepartmentName — departments have no ID column, match by name).",
                    new[] {
                        Prop("startDate", "string", "Period start date (YYYY-MM-DD). Required.", true),
                        Prop("endDate", "string", "Period end date (YYYY-MM-DD). Required.", true),
                        Prop("priorStartDate", "string", "Optional prior-period start (YYYY-MM-DD). Supply with priorEndDate to enable comparison."),
                        Prop("priorEndDate", "string", "Optional prior-period end (YYYY-MM-DD). Supply with priorStartDate to enable comparison."),
                        Prop("glCompanyIDs", "string", "Comma- or pipe-separated tGLCompany.GLCompanyID list. Empty = all GL companies the user can access."),
                        Prop("officeIDs", "string", "Comma- or pipe-separated tOffice.OfficeID list. Empty = all offices."),
                        Prop("classIDs", "string", "Comma- or pipe-separated tClass.ClassID list. Empty = all classes."),
                        Prop("departmentNames", "string", "Comma- or pipe-separated tDepartment.DepartmentName list (no ID column on departments). Empty = all."),
                        Prop("accrualBasis", "integer", "1 = accrual basis (default), 0 = cash basis."),
                        Prop("cashBasisLegacy", "integer", "1 = legacy cash basis (pre-cash-basis-account-types). Default 0. Only consulted when accrualBasis=0."),
                        Prop("runInGLCHomeCurrency", "integer", "1 = report in the GL company's home currency (single-glCompanyID only, must differ from main home currency). Default 0."),
                    },
                    new[] { "startDate", "endDate" }));

            // Both multi P&L reports are listed under the usereports right, even though their
            // descriptions name other rights.
            if (userRights.Admin || userRights.hasRight("usereports", true))
            {
                // allocateBy codes start at 2 (2 to 5). No code 1 is offered.
                tools.Add(MakeTool("get_client_pl_multi",
                    "Return the Client P&L Multi report — one row per client (billable clients + a synthetic '- NONE - OH Client' overhead row), each with revenue, outside/inside costs, adjusted gross income, overhead allocation, and net profit for a date range. This is the multi-client rollup; for the single-GL-account-tree corporate view use get_corporate_pl. Rows are sorted by revenue descending. Returns three blocks: `meta` (asOf, window, rowCount), `clients[]` (clientKey, client, clientID, clientName, companyTypeName, accountManager, projectManager, companyOwner, glCompanyName, officeName, parentClient, salesPerson, revenue, outsideCosts, adjustedGrossIncome, insideLaborCost, insideExpenseCost, overheadAllocation, ordinaryIncome, netProfit, netProfitPercentRevenue, budgetedRevenue, budgetedCOGS, budgetedExpense, and more), and `warnings[]`. Requires the acct_client_gl_pl_ytd right (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set — same as the desktop report. GLCompanyIDs/OfficeIDs/ClassIDs are comma- or pipe-separated lists — each entry can be the code (GLCompanyID/OfficeID/ClassID) or the display name (GLCompanyName/OfficeName/ClassName). parentClientID accepts either tCompany.CustomerID or CompanyName. companyTypeNames accepts a comma/pipe list of names (no ID column). salesPerson/accountManager/projectManager/companyOwner each accept a tUser.UserID, email address, or full name (First Last) — the SP resolves whichever form is supplied. glBudgetMonth accepts a number (1-12) or a month name/abbreviation (e.g. 'March', 'Mar').",
                    new[] {
                        Prop("startDate", "string", "Period start date (YYYY-MM-DD). Required.", true),
                        Prop("endDate", "string", "Period end date (YYYY-MM-DD). Required.", true),
                        Prop("allocateBy", "integer", "Overhead allocation basis: 2=Hours (default), 3=Labor Cost, 4=Total Bill, 5=None."),
                        Prop("includeOtherRow", "integer", "1 = include the '- NONE - OH Client' overhead row (default). 0 = omit."),
                        Prop("subtractCostsBeforeAllocation", "integer", "1 = subtract inside costs from overhead before allocating. Default 0."),
                        Prop("glCompanyIDs", "string", "Comma/pipe list of tGLCompany.GLCompanyID or GLCompanyName. Empty = all GL companies the user can access."),
                        Prop("officeIDs", "string", "Comma/pipe list of tOffice.OfficeID or OfficeName. Empty = all offices."),
                        Prop("classIDs", "string", "Comma/pipe list of tClass.ClassID or ClassName. Empty = all classes."),
                        Prop("parentClientID", "string", "tCompany.CustomerID or CompanyName of a parent client — scopes to that parent + its child clients."),
                        Prop("salesPerson", "string", "UserID, email, or full name (First Last) — scopes to clients assigned to this sales person."),
                        Prop("accountManager", "string", "UserID, email, or full name (First Last) — scopes to clients assigned to this account manager."),
                        Prop("projectManager", "string", "UserID, email, or full name (First Last) — scopes to clients assigned to this project manager."),
                        Prop("companyOwner", "string", "UserID, email, or full name (First Last) — scopes to clients whose contact owner is this person."),
                        Prop("companyTypeNames", "string", "Comma/pipe list of tCompanyType.CompanyTypeName (no ID column). Empty = all."),
                        Prop("glBudgetName", "string", "tGLBudget.BudgetName (the Financial Budget) to compute budgetedRevenue/COGS/Expense against."),
                        Prop("glBudgetMonth", "string", "Month the budget columns are computed for: a number (1-12) or a month name/abbreviation (e.g. 'March', 'Mar'). Requires glBudgetName."),
                        Prop("glBudgetMonthCount", "integer", "Number of consecutive months to sum budget columns over. Default 1."),
                        Prop("includeAllBudgetClients", "integer", "1 = include clients that only appear on the GL budget (no actuals). Default 0."),
                    },
                    new[] { "startDate", "endDate" }));

                // includeOtherRows is a three-level code (0, 1, 2) here, while
                // get_client_pl_multi's includeOtherRow is a 0/1 flag.
                tools.Add(MakeTool("get_project_pl_multi",
                    "Return the Project P&L Multi report — one row per project (plus synthetic '- NONE - No Project' / '- NONE - OH Client' rows for activity not tied to a specific project), each with revenue, outside/inside costs, adjusted gross income, overhead allocation, and net profit for a date range. Rows are sorted by revenue descending. Returns three blocks: `meta` (asOf, window, rowCount), `projects[]` (projectKey, project, projectName, projectNumber, clientProjectNumber, projectTypeName, projectStatusName, client, clientID, clientName, glCompanyName, officeName, campaignName, accountManager, projectManager, companyOwner, primaryContact, salesPerson, revenue, outsideCosts, adjustedGrossIncome, insideLaborCost, insideExpenseCost, overheadAllocation, ordinaryIncome, netProfit, netProfitPercentRevenue, currentTotalBudget, currentTotalBudgetNoTax, and more), and `warnings[]`. Requires the acct_projectprofit right (admins bypass). GL company security is enforced via tUserGLCompanyAccess when tPreference.RestrictToGLCompany is set — same as the desktop report. GLCompanyIDs/OfficeIDs/ClassIDs/projectStatusIDs/clientIDs/campaignIDs all accept a comma/pipe list — 'any of' matching — where each entry can be the code (GLCompanyID/OfficeID/ClassID/ProjectStatusID/CustomerID/CampaignID) or the display name (GLCompanyName/OfficeName/ClassName/ProjectStatus/CompanyName/CampaignName). projectTypeNames/companyTypeNames also accept comma/pipe lists of names (no ID column). parentClientID is a single value (tCompany.CustomerID or CompanyName). clientDivisionID/clientProductID are single values accepting either the ID code or the display name (DivisionID or DivisionName, ProductID or ProductName). accountManager/salesPerson/projectManager/companyOwner each accept a tUser.UserID, email address, or full name (First Last) — the SP resolves whichever form is supplied.",
                    new[] {
                        Prop("startDate", "string", "Period start date (YYYY-MM-DD). Required.", true),
                        Prop("endDate", "string", "Period end date (YYYY-MM-DD). Required.", true),
                        Prop("allocateBy", "integer", "Overhead allocation basis: 2=Hours (default), 3=Labor Cost, 4=Total Bill, 5=None."),
                        Prop("includeOtherRows", "integer", "0=none, 1=add '- NONE - No Project' row, 2=also add '- NONE - OH Client' row (default)."),
                        Prop("subtractCostsBeforeAllocation", "integer", "1 = subtract inside costs from overhead before allocating. Default 0."),
                        Prop("glCompanyIDs", "string", "Comma/pipe list of tGLCompany.GLCompanyID or GLCompanyName. Empty = all GL companies the user can access."),
                        Prop("officeIDs", "string", "Comma/pipe list of tOffice.OfficeID or OfficeName. Empty = all offices."),
                        Prop("classIDs", "string", "Comma/pipe list of tClass.ClassID or ClassName. Empty = all classes."),
                        Prop("parentClientID", "string", "tCompany.CustomerID or CompanyName of a parent client — scopes to that parent + its child clients."),
                        Prop("clientIDs", "string", "Comma/pipe list of tCompany.CustomerID or CompanyName. Empty = all clients."),
                        Prop("projectTypeNames", "string", "Comma/pipe list of tProjectType.ProjectTypeName (no ID column). Empty = all."),
                        Prop("projectStatusIDs", "string", "Comma/pipe list of tProjectStatus.ProjectStatusID or ProjectStatus display name. Empty = all statuses."),
                        Prop("projectActiveOnly", "integer", "1 = active projects only, 0 = inactive only. Omit for no filter."),
                        Prop("campaignIDs", "string", "Comma/pipe list of tCampaign.CampaignID or CampaignName. Empty = all campaigns."),
                        Prop("clientDivisionID", "string", "tClientDivision.DivisionID or DivisionName to filter to a single client division."),
                        Prop("clientProductID", "string", "tClientProduct.ProductID or ProductName to filter to a single client product."),
                        Prop("accountManager", "string", "UserID, email, or full name (First Last) — scopes to projects this person is Account Manager on."),
                        Prop("salesPerson", "string", "UserID, email, or full name (First Last) — scopes to projects whose client is assigned to this sales person."),
                        Prop("projectManager", "string", "UserID, email, or full name (First Last) — scopes to projects this person is Project Manager on."),
                        Prop("companyOwner", "string", "UserID, email, or full name (First Last) — scopes to projects whose client's contact owner is this person."),
                        Prop("projectClosed", "integer", "1 = closed projects only, 0 = open only. Omit for no filter."),
                        Prop("companyTypeNames", "string", "Comma/pipe list of tCompanyType.CompanyTypeName (no ID column). Empty = all."),
                    },
                    new[] { "startDate", "endDate" }));
            }

            // The description says viewing one's own envelopes needs no extra right, but the tool
            // is listed only to holders of billingviewallexpense, or Admin.
            if (userRights.Admin || userRights.hasRight("billingviewallexpense", true))
                tools.Add(MakeTool("get_expense_envelopes",
                    "Return expense envelopes (expense reports) for the current user or another employee. By default returns the calling user's own envelopes in Unsubmitted, Submitted, or Rejected status. Supply targetUserName to view another employee's reports — requires the billingviewallexpense right. targetUserName accepts a UserID login, full name (First Last), or email address. GL company security is enforced: users can only view envelopes for employees in GL companies they can access.",
                    new[] {
                        Prop("targetUserName", "string", "UserID, full name (First Last), or email of the employee whose expense reports to retrieve. Leave empty for your own reports."),
                        Prop("status", "string", "Filter by status: Unsubmitted, Submitted, Rejected, or Approved. Leave empty to return Unsubmitted, Submitted, and Rejected."),
                    },
                    new string[] { }));

            // Listed for every user. It must be followed by the local attach_file tool, which
            // consumes every field this returns.
            tools.Add(MakeTool("prepare_attachment",
                "Prepare a file attachment for upload to a Workamajig record. Returns an upload package (pre-signed S3 URL + finalize token) that the local `attach_file` tool consumes to perform the actual upload. Always pair this with the local `attach_file` tool from the workamajig-local MCP server: call prepare_attachment first, then immediately call attach_file with every field this returns plus the local file path. Permissions are enforced server-side per entity type (ownership, state, GL company access, capability rights). Supported entity types today: tExpenseReceipt (use after add_expense_receipt) and tVoucher (vendor invoices). The leading 't' is optional — 'Voucher' and 'ExpenseReceipt' are accepted and will be normalized automatically.",
                new[] {
                    Prop("entity", "string", "Entity type: 'tExpenseReceipt' or 'tVoucher' (bare forms 'ExpenseReceipt' and 'Voucher' are also accepted). Required.", true),
                    Prop("entityKey", "string", "Primary key of the record. Pass the key exactly as returned by other tools (encrypted string or plain integer — both are accepted). Required.", true),
                    Prop("fileName", "string", "Original filename including extension (e.g. 'dinner.jpg', 'invoice.pdf'). Required.", true),
                    Prop("contentType", "string", "Optional MIME type hint. Server may override based on filename."),
                    Prop("size", "integer", "Optional claimed file size in bytes. If provided, sanity-checked against the 25 MB limit."),
                },
                new[] { "entity", "entityKey", "fileName" }));

            // Gated on billinguseexpenses, the same right as the other expense-writing tools, not
            // on billingviewallexpense.
            if (userRights.Admin || userRights.hasRight("billinguseexpenses", true))
                tools.Add(MakeTool("get_expense_envelope",
                    "Return a single expense envelope (expense report) with all its receipts. Includes the envelope header (employee, status, dates, totals) and individual expense line items. Users may always view their own envelopes; viewing another user's envelope requires the billingviewallexpense right. GL company security is enforced for cross-user access.",
                    new[] {
                        Prop("envelopeNumber", "string", "The expense envelope number to retrieve (e.g. 'EE-1234').", true),
                    },
                    new[] { "envelopeNumber" }));

            // Listed only for Admin or for holders of gl_journalentry. The gl_approvejournalentry
            // right named in the description is not checked here, because that right changes only
            // the approval status stamped on a saved entry, not whether the tool is offered. The
            // lines parameter is marked required in two places, in its own Prop and in the
            // required array, and the two must stay in step. Inside each line only glAccountNumber
            // is schema-required. The rule that a line needs a debitAmount, a creditAmount, or
            // both cannot be expressed in this schema, so it is stated in the text only. The same
            // goes for the header defaults, such as postingDate falling back to today.
            if (userRights.Admin || userRights.hasRight("gl_journalentry", true))
                tools.Add(MakeTool("add_journal_entry",
                    "Create a new General Ledger journal entry (tJournalEntry) with its detail lines (tJournalEntryDetail) in a single call. Add-only — there is no tool to update an existing journal entry. Requires the gl_journalentry right (admins bypass). At least one line is required; each line needs glAccountNumber and either debitAmount or creditAmount. Line-level project/class/office/department/targetGLCompanyID lookups are validated before anything is saved — if any line fails validation, nothing is created (all-or-nothing), except an unresolvable projectNumber, which is downgraded to a warning and the line is saved without the project link. journalNumber is auto-assigned when omitted. postingDate defaults to today. GL company security is enforced when RestrictToGLCompany is enabled. When the JEApprovalEnabled preference is on, the entry is stamped Approved if the caller holds gl_approvejournalentry, otherwise Not Submitted (awaiting approval).",
                    new [] { Prop("postingDate", "string", "GL posting date (YYYY-MM-DD). Defaults to today."), Prop("journalNumber", "string", "Journal number. Auto-assigned from the next available number when omitted."), Prop("description", "string", "Journal entry description / memo."), Prop("autoReverse", "integer", "1 = auto-reversing entry, 0 = normal. Default 0."), Prop("glCompanyID", "string", "GL company ID for the header. Defaults to the system preference when omitted."), Prop("excludeCashBasis", "integer", "1 = exclude this entry from cash-basis reporting. Default 0."), Prop("excludeAccrualBasis", "integer", "1 = exclude this entry from accrual-basis reporting. Default 0."), Prop("classID", "string", "GL class code for the header."), Prop("currencyID", "string", "Currency code for multi-currency companies (e.g. 'EUR', 'GBP'). Omit for home currency."), Prop("exchangeRate", "number", "Exchange rate for currencyID. Defaults to 1."), Prop("glcExchangeRate", "number", "Exchange rate in the GL company's home currency. Defaults to 1."), Prop("lines", "array", "Array of detail line objects. Required — at least one line. Each line needs glAccountNumber and either debitAmount or creditAmount (or both, for a split line).", true,
                        new [] { Prop("glAccountNumber", "string", "GL account number for this line. Required.", true), Prop("debitAmount", "number", "Debit amount for this line."), Prop("creditAmount", "number", "Credit amount for this line."), Prop("memo", "string", "Line memo."), Prop("projectNumber", "string", "Project number to link this line to."), Prop("classID", "string", "GL class code for this line."), Prop("officeID", "string", "Office ID for this line."), Prop("departmentName", "string", "Department name for this line."), Prop("targetGLCompanyID", "string", "Target GL company ID for intercompany lines."), Prop("exchangeRate", "number", "Exchange rate override for this line. Defaults to 1."), Prop("glcExchangeRate", "number", "GL-company-currency exchange rate override for this line. Defaults to 1.") }) },
                    new [] { "lines" }));

            // Only invoiceNumber is schema-required. The vendor is required unless vendorID or
            // orderNumber is given, and that rule is stated in text.
            if (userRights.Admin || userRights.hasRight("purch_editvoucher", true))
                tools.Add(MakeTool("add_vendor_invoice",
                    "Create or update a vendor invoice (AP voucher) and optionally add or update detail lines in a single call. If the invoiceNumber already exists for the specified vendor, the header record is updated instead of inserted (upsert). Lines are processed after the header: omit lineNumber to insert a new line, or supply lineNumber to update an existing line. Supply orderNumber to pre-populate the invoice from a purchase order: the vendor, project, GL company, class, office, currency, due date, and description are loaded from the PO, and all open non-cancelled PO lines are automatically used as invoice detail lines (unless you also supply an explicit 'lines' array, which takes precedence). Caller-supplied field values always override PO-derived values. Requires the purch_editvoucher security right. GL company access is enforced when RestrictToGLCompany is enabled. The invoiceDate is set to today on insert if omitted; changing it on update is intentionally not supported as it affects AP aging. For multi-currency invoices, supply both currencyID and exchangeRate.",
                    new [] { Prop("invoiceNumber", "string", "Vendor invoice number (e.g. 'INV-2026-001'). Required.", true), Prop("orderNumber", "string", "Purchase order number (e.g. 'PO-2026-001'). When supplied, pre-populates the vendor, project, GL company, class, office, currency, due date, and description from the PO. All open non-cancelled PO lines are automatically added as invoice detail lines unless an explicit 'lines' array is also provided. Caller-supplied field values always override PO-derived values."), Prop("vendorName", "string", "Vendor company name. Required unless vendorID is provided or orderNumber is supplied."), Prop("vendorID", "string", "Vendor ID code. Alternative to vendorName."), Prop("invoiceDate", "string", "Invoice date (YYYY-MM-DD). Defaults to today on insert; ignored on update."), Prop("postingDate", "string", "GL posting date (YYYY-MM-DD). Defaults to invoiceDate on insert."), Prop("dateReceived", "string", "Date the invoice was physically received (YYYY-MM-DD). Defaults to invoiceDate on insert."), Prop("dueDate", "string", "Payment due date (YYYY-MM-DD). Calculated from vendor terms if omitted."), Prop("description", "string", "Invoice description / memo."), Prop("projectNumber", "string", "Project number to link the invoice header to."), Prop("glCompanyID", "string", "GL company ID. Defaults to the system preference or project's GL company when omitted."), Prop("apAccountNumber", "string", "Override AP GL account number. Defaults to the system AP account preference."), Prop("classID", "string", "GL class code for the invoice header."), Prop("officeID", "string", "Office ID for the invoice header."), Prop("currencyID", "string", "Currency code for multi-currency invoices (e.g. 'EUR', 'GBP'). Omit for the default company currency."), Prop("exchangeRate", "number", "Exchange rate for the currencyID. Required when currencyID is provided."), Prop("lines", "array", "Array of detail line objects to add or update. Each line is processed after the header is saved. Omit lineNumber to insert a new line; include lineNumber to update an existing line. totalCost is required when inserting a new line.", false,
                        new [] { Prop("totalCost", "number", "Total cost of this line. Required on insert; optional on update."), Prop("shortDescription", "string", "Line description."), Prop("lineNumber", "integer", "Existing line number to update. Omit to insert a new line."), Prop("projectNumber", "string", "Project number to link this line to."), Prop("taskID", "string", "Task ID within the project (requires projectNumber)."), Prop("itemID", "string", "Purchase item code. Also sets the expense GL account from the item's default."), Prop("expenseAccountNumber", "string", "Expense GL account number. Overrides the item's default account."), Prop("classID", "string", "GL class code for this line."), Prop("officeID", "string", "Office ID for this line."), Prop("departmentName", "string", "Department name for this line."), Prop("quantity", "number", "Quantity. Defaults to 1 on insert."), Prop("unitCost", "number", "Unit cost. Defaults to totalCost / quantity on insert."), Prop("unitDescription", "string", "Unit of measure label (e.g. 'EA', 'HR', 'DAY')."), Prop("unitRate", "number", "Billing rate per unit."), Prop("markup", "number", "Markup percentage (e.g. 15.0 = 15%). Used to calculate billable cost."), Prop("billable", "integer", "1 = billable to client, 0 = not billable. Defaults to 0 on insert; keeps existing on update when omitted."), Prop("billableCost", "number", "Override billable amount. Auto-calculated from totalCost and markup when omitted."), Prop("taxable", "integer", "1 = subject to tax 1, 0 = not. Defaults to 0 on insert; keeps existing on update when omitted."), Prop("taxable2", "integer", "1 = subject to tax 2, 0 = not. Defaults to 0 on insert; keeps existing on update when omitted."), Prop("lastVoucher", "integer", "1 = this is the last/final invoice for the PO line. Defaults to 0 on insert; keeps existing on update when omitted.") }) },
                    new [] { "invoiceNumber" }));

            // The required array is empty because either create or update is possible. Whether
            // client, key or number is needed depends on the mode, and the description spells that
            // out.
            if (userRights.Admin || userRights.hasRight("billingeditinvoice", true))
                tools.Add(MakeTool("add_update_client_invoice",
                    "Create or update a client invoice (accounts receivable) together with its manual lines and any advance bills applied to it, in ONE all-or-nothing call: if anything is invalid nothing is saved and every problem is reported. To create: omit invoiceKey (and invoiceNumber, or give a new number). To update: pass invoiceKey (preferred - returned by earlier calls) or an existing invoiceNumber; only the fields you pass change. Only unposted invoices that are Not Sent or Rejected can be updated (or Approved ones when the company approves invoices automatically). The client, GL company, currency and advanceBill flag cannot be changed on an existing invoice. Sales tax is calculated by the server from the header sales taxes and each line's taxable flag - never pass tax amounts. New invoices follow the company's approval setup (normally saved unapproved for review). APPROVE / POST: approve: true approves after saving (only the invoice's assigned approver or an admin; a failed approval saves nothing). post: true posts to the GL after saving (needs the gl_postclientinvoice right and an approved invoice - pass approve too unless the company approves automatically). If posting fails the invoice stays saved/approved and a POST_FAILED warning explains why. An existing invoice waiting for approval can be approved, and an approved one posted, by passing only invoiceKey plus approve / post. LINES: omit invoiceLineKey to add a line; include it to update just the fields you pass; add delete: true to remove it. Lines not listed are left alone. Only manual lines can be changed - lines billed from time/expense transactions and summary lines are read-only. ADVANCE BILLS: apply prepaid advance bill invoices to reduce the balance due. amount is gross (tax included); omit it to apply the most allowed; remove: true takes one off. The total applied can never exceed the invoice's open amount. Advance bills are applied after the lines are saved and tax is recalculated. Use get_unapplied_advance_bills to find which advance bills are available. DEFAULTS on create (same as the Add Invoice screen; each parameter below states its own): dates default to today, GL company / office / class / currency come from the project, and AR account, terms, sales taxes and the lines' sales account come from the client, then the company preferences. On update anything omitted is kept, except that the due date is recalculated when invoiceDate or terms change. The result returns every resolved value - tell the user which defaults were applied. Before calling, show the user what will be saved (client, lines, totals, advance bills) and get their confirmation. Requires the billingeditinvoice right. Not available for companies that calculate tax with Avalara.",
                    new [] { Prop("invoiceKey", "string", "Key of an existing invoice to update, exactly as returned by this tool (a number or an encrypted key string both work). Takes precedence over invoiceNumber."), Prop("invoiceNumber", "string", "Invoice number. Default on create: the next AR number (advance-bill numbering when advanceBill = 1), or left blank until approval when the company assigns numbers at approval. An existing number updates that invoice (its client must match). With invoiceKey it renames the invoice."), Prop("clientID", "string", "Client ID (customer ID). Required to create an invoice unless clientName or projectNumber is given (default: the project's client)."), Prop("clientName", "string", "Client company name - alternative to clientID (must be unique)."), Prop("projectNumber", "string", "Project to bill. Must be open and belong to the client. Drives the GL company, office, class and currency defaults on create, and is the default project for new lines. Empty string clears it."), Prop("invoiceDate", "string", "Invoice date (YYYY-MM-DD). Default: today (Workamajig server date) - pass it explicitly when the user's local date matters."), Prop("postingDate", "string", "GL posting date (YYYY-MM-DD). Default on create: today, or invoiceDate when the company preference 'invoice date updates posting date' is on (then it also follows invoiceDate changes on update)."), Prop("dueDate", "string", "Due date (YYYY-MM-DD). Default: invoiceDate + the payment terms' due days (a new invoice with no terms is due on the invoice date); recalculated when invoiceDate or terms change (30 days when there are no terms) unless you pass dueDate."), Prop("termsDescription", "string", "Payment terms description (e.g. 'Net 30'). Default on create: the client's payment terms, else the company's default terms."), Prop("glCompanyID", "string", "GL company ID (create only - cannot change later). Default: the project's GL company, else the company's default GL company."), Prop("officeID", "string", "Office ID. Default on create: the project's office. New lines default to the header office. Required when the company requires an office on invoice headers. Empty string clears it."), Prop("classID", "string", "GL class ID. Default on create: the project's class. New lines default to the header class. Empty string clears it."), Prop("arAccountNumber", "string", "AR GL account number. Default on create: the client's default AR account, else the company's."), Prop("salesTaxID", "string", "Sales tax 1 ID. Default on create: the client's sales tax. Empty string removes it."), Prop("salesTax2ID", "string", "Sales tax 2 ID. Default on create: the client's second sales tax. Empty string removes it."), Prop("contactName", "string", "Client contact name shown on the invoice. Default on create: the project's billing contact, else the client's primary contact. (The client's billing address, alternate payer, invoice template / layout and the project's campaign are also defaulted.)"), Prop("headerComment", "string", "Comment printed on the invoice header. No default."), Prop("advanceBill", "integer", "Create only: 1 = this invoice is itself an advance bill (a prepayment to apply to later invoices); its lines post to the company's advance billing liability account. Default 0."), Prop("currencyID", "string", "Currency (create only, multi-currency companies). Default: the project's currency, else the client's, else the home currency."), Prop("exchangeRate", "number", "Exchange rate for the currency. Default: the rate on file for the invoice date."), Prop("approve", "boolean", "true = approve the invoice after saving. Only the assigned approver (per the company's approver setting) or an admin. Assigns the invoice number when the company numbers invoices at approval. Default false."), Prop("post", "boolean", "true = post the invoice to the general ledger after saving. Requires gl_postclientinvoice and an approved invoice (pass approve too). A posted invoice can no longer be changed here. Default false."), Prop("lines", "array", "Lines to add, update or delete. Omit invoiceLineKey to add (totalAmount or unitAmount required; subject defaults from the project name); include invoiceLineKey to update only the fields supplied; add delete: true to remove. On update an empty string clears an optional lookup.", false,
                        new [] { Prop("invoiceLineKey", "string", "Existing line to update or delete, exactly as returned by this tool (a number or an encrypted key string both work). Omit to add a line."), Prop("delete", "boolean", "true = delete this line (requires invoiceLineKey)."), Prop("subject", "string", "Line subject (max 100 characters). Default on a new line: the project name, else the header comment; required when neither exists."), Prop("description", "string", "Longer line description."), Prop("quantity", "number", "Quantity. Default on a new line: 1."), Prop("unitAmount", "number", "Unit price. Default: totalAmount / quantity."), Prop("totalAmount", "number", "Line total before tax. Default: quantity x unitAmount. Takes precedence when both are given. A new line needs totalAmount or unitAmount."), Prop("projectNumber", "string", "Project for this line. Default on a new line: the header project."), Prop("taskID", "string", "Budget task ID on the line's project. No default."), Prop("workTypeID", "string", "Billing item ID or name. No default; when given it supplies the line's default sales account."), Prop("salesAccountNumber", "string", "Sales GL account number. Default on a new line: the billing item's GL account, else the client's default sales account, else the company's. On an advance bill: the advance billing liability account."), Prop("classID", "string", "GL class ID. Default on a new line: the header class."), Prop("officeID", "string", "Office ID. Default on a new line: the header office."), Prop("departmentName", "string", "Department name. No default."), Prop("taxable", "integer", "1/true = subject to sales tax 1. Default on a new line: 1 when the company or the project is set to 'taxable on invoice', else 0."), Prop("taxable2", "integer", "1/true = subject to sales tax 2. Same default as taxable.") }),
                        Prop("advanceBills", "array", "Advance bills to apply to (or remove from) this invoice. Regular invoices only. The total applied cannot exceed the invoice's open amount; advance bills not listed are left alone.", false,
                            new[]
                            {
                                Prop("advanceBillInvoiceNumber", "string", "Invoice number of the approved advance bill. Required.", true),
                                Prop("amount", "number", "Amount to apply, tax included. Omit to apply the most allowed. Replaces any amount already applied. More than the advance bill has left is reduced to what it has left (AMOUNT_REDUCED warning)."),
                                Prop("remove", "boolean", "true = take this advance bill off the invoice."),
                            })
                    },
                    new string[] { }));

            // Listed with either billing right. invoiceNumber or invoiceKey and clientID or
            // clientName are alternatives, so nothing is schema-required.
            if (userRights.Admin || userRights.hasRight("billingeditinvoice,billingviewclientinvoice", true))
                tools.Add(MakeTool("get_unapplied_advance_bills",
                    "List the advance bill invoices a client still has available to apply to its invoices, oldest first, with the amount left on each (tax included). Pass invoiceNumber (or invoiceKey) to see only the advance bills that can be applied to that invoice - same GL company and currency - plus any already applied to it. Or pass clientID / clientName (optionally glCompanyID, currencyID) to see everything available to the client and its parent/child companies. Use before add_update_client_invoice's advanceBills. Requires billingeditinvoice or billingviewclientinvoice.",
                    new[] {
                        Prop("invoiceNumber", "string", "Regular invoice the advance bills would be applied to. Supplies the client, GL company and currency."),
                        Prop("invoiceKey", "string", "Alternative to invoiceNumber. A number or an encrypted key string both work."),
                        Prop("clientID", "string", "Client ID (when no invoice is given)."),
                        Prop("clientName", "string", "Client name - alternative to clientID."),
                        Prop("glCompanyID", "string", "Only advance bills in this GL company (ignored when an invoice is given)."),
                        Prop("currencyID", "string", "Only advance bills in this currency (ignored when an invoice is given)."),
                        Prop("maxRows", "integer", "Maximum rows (default 100, max 500)."),
                    },
                    new string[] { }));

            // Listed for every user. Per-list rights, such as GLAccount and User, are described
            // rather than checked here.
            tools.Add(MakeTool("get_lookup_list",
                "Return a system lookup / reference list (users, clients, services, GL accounts, etc.). Common list values: User, Client, Service, GLAccount, GLCompany, Department, Office, Title, ProjectStatus, ProjectType, ActivityType, Vendor, Currency, TimeZone, Skill. Note: the GLAccount list requires the adminsetup_GLSettings permission; users without it will receive an access-denied error. The User list requires the adminemployee right (or administrator access), and its fields are further scoped to the caller's rights: login/security fields require admineditlogin, accounting/billing fields (rates, costs, limits, approvers) require user_billing, and project/time default fields require employee_project_time. Ungranted field groups are omitted and listed in omittedFieldGroups.Special values: 'CompanyCustomFields' — returns the custom field definitions available for companies (fieldName, caption, displayType, valueList); use these fieldName values when passing customFields to add_update_company. Note: the GLAccount list requires the adminsetup_GLSettings permission; users without it will receive an access-denied error.",
                new[] {
                    Prop("list", "string", "Name of the list to retrieve (e.g. 'User', 'Client', 'GLAccount', 'CompanyCustomFields').", true),
                },
                new[] { "list" }));

            // Listed with either useLeads or cm_viewleads. Default topN is 25.
            if (userRights.Admin || userRights.hasRight("useLeads,cm_viewleads", true))
                tools.Add(MakeTool("get_pipeline_leads",
                    "Return a scored, ranked pipeline call list for a sales user. Use for 'who should I call today?' / lead-triage / call-list workflows. Defaults to the calling user's own leads; pass leadOwnerID to view another user's pipeline or set includeUnowned=1 to include leads with no AccountManagerKey. Each lead gets a composite score (0-100) built from engagement recency, pipeline-stage position, value, and urgency, with a recency penalty for leads already touched today. Per-row flags: 'slipped' (EstCloseDate in past) → red; 'cold' (idle >30 days AND value above median) → red; 'stalled' (idle >7 days) → yellow; 'due_soon' (closing within 14 days) → yellow; 'hot' (touched <=3 days AND probability >=70) → green. Sorted severity desc → score desc → close date asc — page 1 is always the urgent list. Returns three blocks: `meta` (leadOwnerName, openCount, totalOpenValue, totalWeightedValue, averageScore, staleCount, slippedCount, truncation), `leads[]`, and `warnings[]`. Requires useLeads or cm_viewleads (admins bypass). GL company security enforced when tPreference.RestrictToGLCompany is set. Filters accept string IDs (UserID/full name for leadOwnerID, stage name for stageID, tGLCompany.GLCompanyID).",
                    new[] {
                        Prop("asOfDate", "string", "Reference date (YYYY-MM-DD). Defaults to today UTC."),
                        Prop("leadOwnerID", "string", "tUser.UserID or 'First Last'. Defaults to caller. Pass empty + includeUnowned=1 for unassigned."),
                        Prop("stageID", "string", "tLeadStage.LeadStageName to filter to one stage."),
                        Prop("glCompanyID", "string", "tGLCompany.GLCompanyID to filter to one GL company."),
                        Prop("minSaleAmount", "string", "Decimal string. Drop leads with SaleAmount below this."),
                        Prop("maxIdleDays", "integer", "Drop leads with no activity in more than this many days."),
                        Prop("includeUnowned", "integer", "1 = include leads with no AccountManagerKey. Default 0."),
                        Prop("topN", "integer", "Pagination ceiling on `leads[]`. Default 25 — call lists are short."),
                        Prop("cursor", "integer", "Row offset for paginated fetches. Default 0."),
                    },
                    new string[] { }));

            // Listed with useOpp, or Admin. All filters are optional.
            if (userRights.Admin || userRights.hasRight("useOpp", true))
                tools.Add(MakeTool("get_opportunities",
                    "Return sales opportunities (leads) with optional filters. Each row includes company, contact, project type, status and outcome.",
                    new[] {
                        Prop("stage", "string", "Filter by stage name."),
                        Prop("status", "string", "Filter by status name."),
                        Prop("owner", "string", "Filter by owner user ID or name."),
                        Prop("startDate", "string", "Filter by start date (YYYY-MM-DD)."),
                        Prop("endDate", "string", "Filter by end date (YYYY-MM-DD)."),
                    },
                    new string[] { }));

            // Listed with useContacts; searchTerm is required.
            if (userRights.Admin || userRights.hasRight("useContacts", true))
                tools.Add(MakeTool("search_contacts",
                    "Search for contacts by name, email, company, or phone.",
                    new[] {
                        Prop("searchTerm", "string", "Search string (name, email, company, phone).", true),
                    },
                    new[] { "searchTerm" }));

            // Listed with addOpp or useOpp. Subject is needed only for new records, so it is not
            // schema-required.
            if (userRights.Admin || userRights.hasRight("addOpp,useOpp", true))
                tools.Add(MakeTool("add_opportunity",
                    "Add or update a sales opportunity.",
                    new[] {
                        Prop("subject", "string", "Opportunity subject / title. Required for new."),
                        Prop("opportunityID", "string", "Opportunity ID for updates."),
                        Prop("companyName", "string", "Company name or customer ID."),
                        Prop("contactName", "string", "Contact name or email."),
                        Prop("projectType", "string", "Project type name."),
                        Prop("status", "string", "Status name."),
                        Prop("stage", "string", "Stage name."),
                        Prop("currentStatus", "string", "Current status comment."),
                        Prop("probability", "integer", "Win probability 0-100 (default 100)."),
                        Prop("saleAmount", "number", "Estimated value (default 0)."),
                        Prop("startDate", "string", "Start date (YYYY-MM-DD)."),
                        Prop("estCloseDate", "string", "Estimated close date (YYYY-MM-DD)."),
                        Prop("description", "string", "Detailed description."),
                    },
                    new string[] { }));

            // Listed with addLeads. No field is schema-required.
            if (userRights.Admin || userRights.hasRight("addLeads", true))
                tools.Add(MakeTool("add_lead",
                    "Create a new lead with contact and company information.",
                    new[] {
                        Prop("firstName", "string", "First name."),
                        Prop("lastName", "string", "Last name."),
                        Prop("email", "string", "Email address."),
                        Prop("companyName", "string", "Company / organisation name."),
                        Prop("phone1", "string", "Primary phone number."),
                        Prop("title", "string", "Job title."),
                        Prop("oppSubject", "string", "Opportunity subject."),
                        Prop("oppAmount", "number", "Opportunity estimated value."),
                        Prop("oppProjectType", "string", "Opportunity project type."),
                        Prop("oppDescription", "string", "Opportunity description."),
                        Prop("address1", "string", "Street address line 1."),
                        Prop("city", "string", "City."),
                        Prop("state", "string", "State / province."),
                        Prop("postalCode", "string", "Postal / zip code."),
                        Prop("country", "string", "Country."),
                        Prop("comments", "string", "Notes / comments."),
                    },
                    new string[] { }));

            // Listed for every user; companyName is always required, including for updates by
            // companyKey. In update_client, the schema requires nothing.
            tools.Add(MakeTool("add_update_company",
                "Create or update a company record in the sales/CRM module. If companyKey is supplied the matching record is updated. If companyKey is omitted (or 0) the tool first tries to find an existing company by companyName; if none is found a new company is created. To rename an existing company (when the caller only knows its current name, not its companyKey), pass the current name in existingCompanyName and the desired new name in companyName — the tool looks up the company by existingCompanyName and renames it to companyName. If existingCompanyName is supplied and no company matches it, the call fails with NOT_FOUND rather than creating a new company. OwnerCompanyKey is always set to the calling user's tenant — do not ask the user for it. Access is subject to the user's GL company restrictions. accountManager, companyOwner, salesPerson, and primaryContact are resolved by name/email/UserID against existing users/contacts — they are not created. companySource and companyType are resolved by name against existing tSource/tCompanyType records for the tenant — they are not created either. Any of these that don't resolve to an existing record return a NOT_FOUND error. addressName, address1, address2, address3, city, state, postalCode, and country add or update one of the company's addresses — a company can have multiple named addresses. addressName is required whenever any of these fields (or mainAddress) is supplied: it is looked up against the company's existing addresses, and a match is updated in place (fields left out are preserved as-is); no match creates a new address with that name. Pass mainAddress=true to promote the saved address to the company's default address (tCompany.DefaultAddressKey) — this is the only way an address becomes the default; it is not automatic. Custom fields can be written in the same call via the customFields array. Use get_lookup_list with list='CompanyCustomFields' to discover available field names before writing custom fields, or list='Source' / list='CompanyType' to see valid source/type names.",
                new[] {
                    Prop("companyName", "string", "Company name to save. Required. Used as the lookup key when neither companyKey nor existingCompanyName is supplied.", true),
                    Prop("companyKey", "integer", "Primary key of the company to update. Omit to create/look up by name instead."),
                    Prop("existingCompanyName", "string", "The company's CURRENT name, used only to look it up (e.g. to rename it — pass the new name in companyName). Omit unless renaming and companyKey is unknown."),
                    Prop("phone", "string", "Main phone number."),
                    Prop("fax", "string", "Fax number."),
                    Prop("webSite", "string", "Website URL."),
                    Prop("active", "integer", "1 = active, 0 = inactive. Omit to leave unchanged on an update (new companies default to active)."),
                    Prop("comments", "string", "Notes / comments."),
                    Prop("twitterID", "string", "Twitter / X handle."),
                    Prop("currencyID", "string", "Currency code (e.g. 'USD'). Omit to use the home currency."),
                    Prop("dateConverted", "string", "Date the lead was converted to a company (YYYY-MM-DD)."),
                    Prop("accountManager", "string", "Account Manager to assign — name, email, or UserID of an internal user. Must already exist; errors with NOT_FOUND if no match."),
                    Prop("companyOwner", "string", "Company Owner to assign — name, email, or UserID of an internal user. Must already exist; errors with NOT_FOUND if no match."),
                    Prop("salesPerson", "string", "Salesperson to assign — name, email, or UserID of an internal user. Must already exist; errors with NOT_FOUND if no match."),
                    Prop("primaryContact", "string", "Primary contact for the company — name, email, or UserID of an existing contact. Must already exist; errors with NOT_FOUND if no match."),
                    Prop("companySource", "string", "Lead source name (from tSource, scoped to the tenant). Must already exist; errors with NOT_FOUND if no match."),
                    Prop("companyType", "string", "Company type name (from tCompanyType, scoped to the tenant). Must already exist; errors with NOT_FOUND if no match."),
                    Prop("addressName", "string", "Name of the address (e.g. 'Headquarters', 'Billing'). Required whenever address1-3/city/state/postalCode/country/mainAddress is supplied — used to find an existing address for this company (matched by name) to update, or to name a new one if no match is found."),
                    Prop("address1", "string", "Street address line 1. Any address field omitted is left unchanged on an existing address."),
                    Prop("address2", "string", "Street address line 2."),
                    Prop("address3", "string", "Street address line 3."),
                    Prop("city", "string", "City."),
                    Prop("state", "string", "State / province."),
                    Prop("postalCode", "string", "Postal / zip code."),
                    Prop("country", "string", "Country."),
                    Prop("mainAddress", "boolean", "Set true to make this the company's default address (tCompany.DefaultAddressKey). Requires addressName. Omit or false to leave the current default unchanged."),
                    Prop("customFields", "array", "Optional custom field values. Each item: { fieldName, value }. fieldName must match the FieldName (programmer name) from tFieldDef — call get_lookup_list with list='CompanyCustomFields' to see available names.", false,
                        new[] {
                            Prop("fieldName", "string", "Programmer field name (e.g. 'Industry'). Required.", true),
                            Prop("value", "string", "Value to save.", true)
                        })
                },
                new[] { "companyName" }));

            // Listed for every user. At least one of companyKey, companyName or customerId must be
            // given, which the text states.
            tools.Add(MakeTool("get_company_details",
                "Get details for a single company in the sales/CRM module. Identify the company by companyKey (fastest, from a prior tool result), companyName, or customerId — provide at least one. Returns core company info (type, owner, account manager, sales person, project manager, primary contact, GL company, office, parent company) plus a plain-integer companyKey for reuse in other queries such as add_update_company or update_client. Access requires being an administrator, the company's owner, or having the 'View Companies You Do Not Own' right (viewOtherCompanies) — otherwise the call is denied. Custom fields are only included if you're an administrator or have the 'viewCompanyCustomFields' right.",
                new[] {
                    Prop("companyKey", "integer", "Primary key of the company to look up. Fastest option if known."),
                    Prop("companyName", "string", "Company name to look up. Used if companyKey is omitted."),
                    Prop("customerId", "string", "Customer ID (CustomerID) to look up. Used if companyKey is omitted.")
                },
                new string[] { }));

            // Listed for every user; the cm_editacctinfo rule is described, not checked here.
            // Every field is optional, so the required array is empty.
            tools.Add(MakeTool("update_client",
                "Update client-specific fields (billing configuration, rates, addresses, staff assignments, tax/EIN info) on a company that already exists — separate from add_update_company (general company create/update) and convert_company_to_client (the one-time conversion to Billable Client status). This tool only updates an existing record — it never creates a new company. Use add_update_company first to create the company, and convert_company_to_client first to give it a Client ID and Billable Client status, then use this tool to manage its ongoing client settings. companyKey or companyName resolves the target; NOT_FOUND if no match. Requires the caller to be an administrator, or to have the 'cm_editacctinfo' right — otherwise returns ACCESS_DENIED. Access is also subject to the user's GL company restrictions. Every field is optional and partial-update-safe: any field you omit keeps its current value — only the fields you pass are changed. accountManager, salesPerson, companyOwner, projectManager, billingManager, and primaryContact are resolved by name/email/UserID against existing users/contacts. paymentTerms, glCompany, office, and parentCompany are resolved by name against existing tenant records. Any of these that don't resolve return a NOT_FOUND error. addressName is required whenever address1/2/3, city, state, postalCode, or country is supplied — it identifies which address is being edited (the company's default address unless defaultAddressKey says otherwise); omitted address fields are preserved from the current address, not blanked. Separately, addressName is also looked up against the company's existing addresses (by name) to resolve billingAddressKey — pass addressName alone (or with billingAddressKey omitted) to set the client's billing address to an already-existing named address; NOT_FOUND if no address on this company matches that name. This lookup wins over an explicit billingAddressKey if both are supplied. defaultBillingMethod: 1=Time and Materials, 2=Fixed Fee, 3=Retainer. Setting billableClient to false/0 fails with INVALID_VALUE if the client has active projects, invoices, or checks on file. Does NOT accept ACH bank account fields (routing/account number, name on account) — those remain UI-only by design.",
                new[] {
                    Prop("companyName", "string", "Client company name. Required if companyKey is omitted — also used to look up the record."),
                    Prop("companyKey", "integer", "Primary key of the client to update. Omit to look up by companyName instead."),
                    Prop("customerID", "string", "Client ID (tCompany.CustomerID). Must be unique among Billable Clients in the tenant — returns DUPLICATE if already assigned."),
                    Prop("billableClient", "integer", "1 = Billable Client, 0 = not. Setting to 0 fails with INVALID_VALUE if the client has active projects/invoices/checks."),
                    Prop("phone", "string", "Main phone number."),
                    Prop("fax", "string", "Fax number."),
                    Prop("webSite", "string", "Website URL."),
                    Prop("twitterID", "string", "Twitter / X handle."),
                    Prop("comments", "string", "Notes / comments."),
                    Prop("currencyID", "string", "Currency code (e.g. 'USD'). Omit to leave unchanged."),
                    Prop("einNumber", "string", "EIN / tax ID number."),
                    Prop("billingName", "string", "Name to print on invoices, if different from companyName."),
                    Prop("addressName", "string", "Name of the address being edited (e.g. 'Headquarters', 'Billing'). Required whenever address1-3/city/state/postalCode/country is supplied."),
                    Prop("address1", "string", "Street address line 1. Omitted address fields are preserved from the current address, not blanked."),
                    Prop("address2", "string", "Street address line 2."),
                    Prop("address3", "string", "Street address line 3."),
                    Prop("city", "string", "City."),
                    Prop("state", "string", "State / province."),
                    Prop("postalCode", "string", "Postal / zip code."),
                    Prop("country", "string", "Country."),
                    Prop("defaultAddressKey", "integer", "Key of an existing address to edit in place. Omit to edit/create the company's current default address."),
                    Prop("billingAddressKey", "integer", "Key of an existing address to use for billing. Prefer addressName instead — when addressName is supplied it is looked up on tAddress for this company and its key is used here, overriding this field."),
                    Prop("primaryContact", "string", "Primary contact — name, email, or UserID of an existing contact. Must already exist; NOT_FOUND if no match."),
                    Prop("accountManager", "string", "Account Manager — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("salesPerson", "string", "Salesperson — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("companyOwner", "string", "Contact/company owner — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("projectManager", "string", "Default Project Manager — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("billingManager", "string", "Billing Manager — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("paymentTerms", "string", "Payment terms name (from tPaymentTerms, scoped to the tenant). Must already exist; NOT_FOUND if no match."),
                    Prop("glCompany", "string", "GL Company name (from tGLCompany, scoped to the tenant). Must already exist; NOT_FOUND if no match."),
                    Prop("office", "string", "Office name (from tOffice, scoped to the tenant). Must already exist; NOT_FOUND if no match."),
                    Prop("parentCompany", "string", "Name of an existing company (in this tenant) to set as the parent company. Must already exist; NOT_FOUND if no match."),
                    Prop("getRateFrom", "integer", "Where labor rates are pulled from (matches the Client Setup screen's dropdown)."),
                    Prop("timeRateSheetKey", "integer", "Time rate sheet key."),
                    Prop("hourlyRate", "string", "Default hourly rate (decimal, e.g. '125.00')."),
                    Prop("getMarkupFrom", "integer", "Where item markup is pulled from (matches the Client Setup screen's dropdown)."),
                    Prop("itemRateSheetKey", "integer", "Item rate sheet key."),
                    Prop("itemMarkup", "string", "Default item markup percentage (decimal)."),
                    Prop("ioCommission", "string", "In-office commission percentage (decimal)."),
                    Prop("bcCommission", "string", "Billable cost commission percentage (decimal)."),
                    Prop("ioBillAt", "integer", "In-office bill-at code."),
                    Prop("bcBillAt", "integer", "Billable cost bill-at code."),
                    Prop("defaultBillingMethod", "integer", "Default billing method: 1=Time and Materials, 2=Fixed Fee, 3=Retainer."),
                    Prop("defaultARLineFormat", "integer", "Numeric A/R invoice line-consolidation format code (matches the Client Setup screen's dropdown)."),
                    Prop("defaultFFLineFormat", "integer", "Numeric Fixed Fee invoice line-consolidation format code."),
                    Prop("defaultRetainerKey", "integer", "Default retainer key."),
                    Prop("oneInvoicePer", "integer", "Invoice consolidation code (one invoice per project/campaign/etc)."),
                    Prop("defaultExpensesNotIncluded", "integer", "1 = expenses excluded from Fixed Fee/Retainer invoices by default."),
                    Prop("defaultSalesAccountKey", "integer", "Default sales GL account key."),
                    Prop("defaultARAccountKey", "integer", "Default A/R GL account key."),
                    Prop("salesTaxKey", "integer", "Primary sales tax key."),
                    Prop("salesTax2Key", "integer", "Secondary sales tax key."),
                    Prop("invoiceTemplateKey", "integer", "Invoice template key."),
                    Prop("estimateTemplateKey", "integer", "Estimate template key."),
                    Prop("estimateLaborTaxable", "integer", "-1 = default from template's estimate; otherwise a taxability code."),
                    Prop("titleRateSheetKey", "integer", "Title-based rate sheet key."),
                    Prop("defaultTeamKey", "integer", "Default team key."),
                    Prop("nextProjectNum", "integer", "Next project number to assign for this client."),
                    Prop("nextCampaignNum", "integer", "Next campaign number to assign for this client."),
                    Prop("includeRetainerOnClientWorksheet", "integer", "1 = include retainers on the client worksheet."),
                    Prop("overhead", "integer", "1 = this is an overhead client."),
                    Prop("activeClient", "integer", "1 = active as a Billable Client, 0 = inactive. Fails with INVALID_VALUE if deactivating a client that still has active projects/invoices/checks."),
                    Prop("doNotUse", "integer", "1 = flagged do-not-use."),
                    Prop("ccReceipts", "integer", "1 = this client can pay by credit card."),
                    Prop("defaultProjectsNonBillable", "integer", "1 = new projects for this client default to non-billable."),
                    Prop("fixedFeeAddProjectLine", "integer", "1 = add a project line on Fixed Fee invoices."),
                    Prop("forecastForceToFF", "integer", "1 = force forecast as Fixed Fee when billing method is Time and Materials."),
                    Prop("allTrackBudgetTasksOnInvoice", "integer", "1 = track all budgeted tasks on invoices for this client."),
                    Prop("lockLaborRate", "integer", "1 = lock the labor rate so it can't be overridden per-project."),
                    Prop("lockMarkupFrom", "integer", "1 = lock the markup source so it can't be overridden per-project."),
                    Prop("requireCommentsOnTime", "integer", "1 = require comments on time entries for this client."),
                    Prop("billingEmailContactKey", "integer", "UserKey of the contact who receives billing emails."),
                    Prop("projectColor", "string", "Hex color used to tag this client's projects on the schedule/calendar."),
                    Prop("layoutKey", "integer", "Invoice/estimate layout key."),
                    Prop("avalaraTaxExempt", "integer", "1 = this client is Avalara tax-exempt."),
                    Prop("avalaraTaxExemptReason", "string", "Reason for Avalara tax exemption."),
                    Prop("avalaraTaxCodeKey", "integer", "Avalara tax code key."),
                    Prop("keyPeople1", "integer", "Key People slot 1 — UserKey/ContactKey."),
                    Prop("keyPeople2", "integer", "Key People slot 2 — UserKey/ContactKey."),
                    Prop("keyPeople3", "integer", "Key People slot 3 — UserKey/ContactKey."),
                    Prop("keyPeople4", "integer", "Key People slot 4 — UserKey/ContactKey."),
                    Prop("keyPeople5", "integer", "Key People slot 5 — UserKey/ContactKey."),
                    Prop("keyPeople6", "integer", "Key People slot 6 — UserKey/ContactKey."),
                    Prop("dateConverted", "string", "Date the lead was converted to a client (YYYY-MM-DD)."),
                    Prop("parentCompanyDivisionKey", "integer", "Division key under the parent company.")
                },
                new string[] { }));

            // Listed for every user. Banking fields are deliberately absent from this parameter
            // list.
            tools.Add(MakeTool("update_vendor",
                "Update vendor-specific fields (payment terms, 1099/tax info, PO text, staff assignments) on a company that already exists — separate from add_update_company (general company create/update) and convert_company_to_vendor (the one-time conversion to Vendor status). This tool only updates an existing record — it never creates a new company. Use add_update_company first to create the company, and convert_company_to_vendor first to give it a Vendor ID, then use this tool to manage its ongoing vendor settings. companyKey or companyName resolves the target; NOT_FOUND if no match. Requires the caller to be an administrator, or to have the 'cm_editacctinfo' right — otherwise returns ACCESS_DENIED. Access is also subject to the user's GL company restrictions. Every field is optional and partial-update-safe: any field you omit keeps its current value — only the fields you pass are changed. companyOwner and defaultAPApprover are resolved by name/email/UserID against existing internal users; a non-matching name returns NOT_FOUND. addressName is required whenever address1/2/3, city, state, postalCode, or country is supplied. NOTE: unlike update_client, supplying addressName always creates a NEW address row on this vendor (matching the underlying sptCompanyUpdateVendor/Vendor.vb behavior exactly) rather than editing one in place — omitted address fields are still filled in from the vendor's current default address so a partial address update doesn't create a row with blank fields, but repeated calls with addressName will add multiple address records. Setting vendorID fails with DUPLICATE if already assigned to another Vendor. Does NOT accept banking/wire fields (bank account/routing number, account name, BIC, IBAN, country code, ACH/ABA/PAIN enablement, ACH notification email) — those remain UI-only by design; an AI-driven tool should not be able to redirect where a vendor gets paid.",
                new[] {
                    Prop("companyName", "string", "Vendor company name. Required if companyKey is omitted — also used to look up the record."),
                    Prop("companyKey", "integer", "Primary key of the vendor to update. Omit to look up by companyName instead."),
                    Prop("vendorID", "string", "Vendor ID (tCompany.VendorID). Must be unique among Vendors in the tenant — returns DUPLICATE if already assigned."),
                    Prop("vendor", "integer", "1 = this company is a Vendor, 0 = not."),
                    Prop("active", "integer", "1 = active company record, 0 = inactive."),
                    Prop("activeVendor", "integer", "1 = active as a Vendor, 0 = inactive as a Vendor."),
                    Prop("overheadVendor", "integer", "1 = this is an overhead vendor."),
                    Prop("onHold", "integer", "1 = payments to this vendor are on hold."),
                    Prop("vendorDownloaded", "integer", "1 = this vendor was created via an external download/import."),
                    Prop("webSite", "string", "Website URL."),
                    Prop("phone", "string", "Main phone number."),
                    Prop("fax", "string", "Fax number."),
                    Prop("einNumber", "string", "EIN / tax ID number."),
                    Prop("dba", "string", "\"Doing business as\" name."),
                    Prop("useDBAForPayment", "integer", "1 = print the DBA name (instead of company name) on payments."),
                    Prop("useDBAForPayment1099", "integer", "1 = print the DBA name on 1099 filings."),
                    Prop("useAltAddress", "integer", "1 = use an alternate address for printed 1099s."),
                    Prop("currencyID", "string", "Currency code (e.g. 'USD'). Omit to leave unchanged."),
                    Prop("addressName", "string", "Name for the address being added (e.g. 'Remit To'). Required whenever address1-3/city/state/postalCode/country is supplied. NOTE: always creates a new address row — see tool description."),
                    Prop("address1", "string", "Street address line 1. Omitted address fields are filled in from the vendor's current default address."),
                    Prop("address2", "string", "Street address line 2."),
                    Prop("address3", "string", "Street address line 3."),
                    Prop("city", "string", "City."),
                    Prop("state", "string", "State / province."),
                    Prop("postalCode", "string", "Postal / zip code."),
                    Prop("country", "string", "Country."),
                    Prop("paymentAddressKey", "integer", "Key of an existing address to use for payments/remittance."),
                    Prop("companyOwner", "string", "Contact/company owner — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("defaultAPApprover", "string", "Default AP approver for this vendor's invoices — name, email, or UserID of an internal user. Must already exist; NOT_FOUND if no match."),
                    Prop("defaultExpenseAccountKey", "integer", "Default expense GL account key."),
                    Prop("defaultAPAccountKey", "integer", "Default A/P GL account key."),
                    Prop("vendorSalesTaxKey", "integer", "Primary vendor sales tax key."),
                    Prop("vendorSalesTax2Key", "integer", "Secondary vendor sales tax key."),
                    Prop("defaultMemo", "string", "Default memo text printed on payments to this vendor."),
                    Prop("termsDays", "integer", "Payment terms: number of days."),
                    Prop("termsPercent", "string", "Payment terms: discount percentage (decimal)."),
                    Prop("termsNet", "integer", "Payment terms: net days."),
                    Prop("type1099", "integer", "1099 type code."),
                    Prop("box1099", "string", "1099 box designation."),
                    Prop("fatcaFilingRequirement", "integer", "1 = FATCA filing requirement applies to this vendor."),
                    Prop("avalaraTaxCodeKey", "integer", "Avalara tax code key."),
                    Prop("poHeaderStandardTextKey", "integer", "Standard text key printed in the PO header for this vendor."),
                    Prop("poFooterStandardTextKey", "integer", "Standard text key printed in the PO footer for this vendor."),
                    Prop("ccAccepted", "integer", "1 = this vendor accepts credit card payment."),
                    Prop("ccAccountKey", "integer", "GL account key used for credit card payments to this vendor."),
                    Prop("emailCCToAddress", "string", "Email address CC'd on payment remittance notices."),
                    Prop("vCardAccepted", "integer", "1 = this vendor accepts virtual card payment."),
                    Prop("onePaymentPerVoucher", "integer", "1 = issue one payment per voucher rather than consolidating."),
                    Prop("ccPayeeName", "string", "Payee name to print for credit card payments.")
                },
                new string[] { }));

            // Listed for every user; clientId is the only schema-required field.
            tools.Add(MakeTool("convert_company_to_client",
                "Convert an existing company into a Billable Client. Requires the caller to be an administrator, or to have BOTH the 'addCompanies' and 'cm_editacctinfo' rights — otherwise returns ACCESS_DENIED. Fails if the company is already a Billable Client (convert_company_to_client is not for editing an existing client — use add_update_company for that). clientId is required; if it's already assigned to another Billable Client in this tenant, returns a DUPLICATE error. If this tenant's preferences require a GL Company for new clients, glCompany is also required and is resolved by name against existing GL Companies — a non-matching name returns NOT_FOUND. Does not replicate every side effect of converting a client through the UI (e.g. no notification email, no audit-log entry, no service-list setup) — it sets the core Billable Client flag, Client ID, and GL Company, and ensures the converting user has GL-company access to the record if this tenant restricts access by GL company.",
                new[] {
                    Prop("companyName", "string", "Name of the company to convert. Required unless companyKey is supplied."),
                    Prop("companyKey", "integer", "Primary key of the company to convert. Omit to look up by companyName instead."),
                    Prop("clientId", "string", "Client ID to assign. Required. Fails with DUPLICATE if already assigned to another Billable Client.", true),
                    Prop("glCompany", "string", "GL Company name to assign. Required only if this tenant's preferences require a GL Company for new clients; resolved by name against existing GL Companies — errors with NOT_FOUND if no match.")
                },
                new[] { "clientId" }));

            // Mirrors convert_company_to_client, with vendorId required.
            tools.Add(MakeTool("convert_company_to_vendor",
                "Convert an existing company into a Vendor. Requires the caller to be an administrator, or to have BOTH the 'addCompanies' and 'cm_editacctinfo' rights — otherwise returns ACCESS_DENIED. Fails if the company is already a Vendor (convert_company_to_vendor is not for editing an existing vendor — use add_update_company for that). vendorId is required; if it's already assigned to another Vendor in this tenant, returns a DUPLICATE error. If this tenant's preferences require a GL Company for new vendors, glCompany is also required and is resolved by name against existing GL Companies — a non-matching name returns NOT_FOUND. Does not replicate every side effect of converting a vendor through the UI (e.g. no notification email, no audit-log entry, no banking/1099 setup) — it sets the core Vendor flag, Vendor ID, and GL Company, and ensures the converting user has GL-company access to the record if this tenant restricts access by GL company.",
                new[] {
                    Prop("companyName", "string", "Name of the company to convert. Required unless companyKey is supplied."),
                    Prop("companyKey", "integer", "Primary key of the company to convert. Omit to look up by companyName instead."),
                    Prop("vendorId", "string", "Vendor ID to assign. Required. Fails with DUPLICATE if already assigned to another Vendor.", true),
                    Prop("glCompany", "string", "GL Company name to assign. Required only if this tenant's preferences require a GL Company for new vendors; resolved by name against existing GL Companies — errors with NOT_FOUND if no match.")
                },
                new[] { "vendorId" }));

            // Listed for every user; viewing other users' entries depends on rights named in the
            // text. Dates may be given in two formats.
            tools.Add(MakeTool("get_time_entries",
                "Return time entries for the current user or a specified user within a date range. To view another user's entries the caller must have the billingviewalltime right, be an administrator, or have billingviewusersiapprove and be that user's designated timesheet approver.",
                new[] {
                    Prop("startDate", "string", "Start date (YYYY-MM-DD or MM/dd/yyyy). Required.", true),
                    Prop("endDate", "string", "End date (YYYY-MM-DD or MM/dd/yyyy). Required.", true),
                    Prop("targetUserID", "string", "Optional. First and last name, UserID, or email address of the user whose time to retrieve. Omit to return the current user's own entries."),
                },
                new[] { "startDate", "endDate" }));

            // The utilization formula divides billable hours by weekdays × hoursPerDay, minus PTO.
            // For example, 20 weekdays × 8 gives 160; less 8 hours PTO leaves 152, so 114 billable
            // hours is 75%.
            if (userRights.Admin || userRights.hasRight("billingviewalltime", true))
                tools.Add(MakeTool("get_utilization",
                    "Return billable utilization (billable hours / capacity basis, where basis = weekdays in the window x hoursPerDay, minus PTO) at the agency / department / office / person grain. The result always includes a grain='agency' headline row plus rows at the requested grain, each with a prior-period comparison (equal-length window immediately before) and a server-computed severity flag against the 72-82% healthy band (red below 65% or above 90%). Use this for the utilization & capacity section of an agency brief. Viewing other users requires the billingviewalltime right (admins bypass); without it the caller sees only their own row.",
                    new[] {
                        Prop("startDate", "string", "Window start (YYYY-MM-DD or MM/dd/yyyy). Required.", true),
                        Prop("endDate", "string", "Window end (YYYY-MM-DD or MM/dd/yyyy). Required.", true),
                        Prop("groupBy", "string", "Grain: 'person' (default), 'department', 'office', or 'agency'."),
                        Prop("targetUserID", "string", "Scope to one resource by UserID, email, or full name."),
                        Prop("departmentName", "string", "Scope to one department (partial name match)."),
                        Prop("officeName", "string", "Scope to one office (partial name match)."),
                        Prop("hoursPerDay", "number", "Capacity basis per weekday. Default 8."),
                        Prop("targetPct", "number", "Utilization target midpoint (percent) for variance. Default 77."),
                    },
                    new[] { "startDate", "endDate" }));

            // One billingusetimesheet check lists all three time tools in this block together.
            if (userRights.Admin || userRights.hasRight("billingusetimesheet", true))
            {
                // The required array is empty because a caller may use either the entries array or
                // the top-level fields. Inside entries, projectNumber and hours are marked
                // required.
                tools.Add(MakeTool("add_time_entry",
                    "Add one or more time entries. Two usage forms:\n  • Bulk: pass `entries` as an array of time-entry objects (preferred for multiple entries).\n  • Single: pass the time-entry fields (`projectNumber`, `hours`, `workDate`, …) directly at the top level — no `entries` wrapper.\nEach entry requires projectNumber and hours.",
                    new[] {
                        Prop("entries", "array", "Array of time-entry objects (omit when sending a single entry at the top level).", false,
                            new[] { Prop("projectNumber", "string", "Project number. Required.", true), Prop("hours", "number", "Hours to log. Required.", true), Prop("workDate", "string", "Work date (YYYY-MM-DD). Defaults to today."), Prop("taskId", "string", "Task ID within the project."), Prop("serviceName", "string", "Service code or description."), Prop("comments", "string", "Time entry comments."), Prop("startTime", "string", "Start time (HH:mm)."), Prop("endTime", "string", "End time (HH:mm).") }),
                        Prop("projectNumber", "string", "Project number (single-entry form, when `entries` is omitted)."),
                        Prop("hours", "number", "Hours to log (single-entry form, when `entries` is omitted)."),
                        Prop("workDate", "string", "Work date YYYY-MM-DD (single-entry form, when `entries` is omitted). Defaults to today."),
                        Prop("taskId", "string", "Task ID (single-entry form, when `entries` is omitted)."),
                        Prop("serviceName", "string", "Service code or description (single-entry form, when `entries` is omitted)."),
                        Prop("comments", "string", "Comments (single-entry form, when `entries` is omitted)."),
                        Prop("startTime", "string", "Start time HH:mm (single-entry form, when `entries` is omitted)."),
                        Prop("endTime", "string", "End time HH:mm (single-entry form, when `entries` is omitted)."),
                    },
                    new string[] { }));

                // All fields are optional; the timer starts for the current user.
                tools.Add(MakeTool("start_timer",
                    "Start a running timer for the current user.",
                    new[] {
                        Prop("projectNumber", "string", "Project to associate the timer with."),
                        Prop("taskId", "string", "Task ID within the project."),
                        Prop("serviceName", "string", "Service code or description."),
                    },
                    new string[] { }));

                // Any date inside the timesheet period selects that timesheet; workDate is
                // required.
                tools.Add(MakeTool("submit_timesheet",
                    "Submit the timesheet that covers a given date for approval.",
                    new[] {
                        Prop("workDate", "string", "Any date in the timesheet period (YYYY-MM-DD). Required.", true),
                    },
                    new[] { "workDate" }));
            }

            // The tool array goes into an ASObject under the key "tools", the shape a tools/list
            // result takes.
            var result = new ASObject();
            // ToArray copies the list into an object array, which is the form the ASObject result
            // carries.
            result["tools"] = tools.ToArray();
            // The request id is handed back unchanged so the caller can match this answer to its
            // request. The Rights object is a local built fresh on each call, so a change to a
            // user's rights shows up on that user's next tools/list request and is not cached
            // between requests. Several tools are added with no rights check at all, for example
            // get_project_summary, search_everything and add_update_project. As a result the tools
            // array always holds at least those entries, even for a user who holds none of the
            // checked rights and is not Admin.
            return McpResult(id, result);
        }
    }
}
