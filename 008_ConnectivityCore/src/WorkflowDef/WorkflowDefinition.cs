/*
 * Reads an XML document of workflow definitions and creates each workflow through the Workflows
 * and WorkflowRoutings data calls. The three LoadWorkflowDefs overloads chain from a file to a
 * stream to an XmlDocument, and the last one walks every "Workflow" element under the top-level
 * "Workflows" element. For each workflow, roles, states, activities, state-activity links and
 * routings are created in that order. Later steps look up earlier objects through Hashtables keyed
 * by the "Name" attribute. A missing section stops that workflow after the earlier parts were
 * already created.
 */
namespace Connectivity.Core.WorkflowDef
{
	using System.IO;
	using System.Xml;
	using System.Collections;
	using Connectivity.Core.Objects;
	using Connectivity.Core.DataAccess;

	/// <summary>
	/// WorkflowDefinition
	/// </summary>
	public class WorkflowDefinition
	{
        #region Public Methods
        /// <summary>
        /// Setup workflow definitions from a file.
        /// </summary>
        /// <param name="workflowDefFileSpec">The workflow definition file name.</param>
		public static void LoadWorkflowDefs(string workflowDefFileSpec)
		{
			// FileShare.None makes other attempts to open the file fail while it is being loaded,
			// and the using block closes it afterwards.
			using (FileStream workflowDefStream = File.Open(workflowDefFileSpec, FileMode.Open, FileAccess.Read, FileShare.None))
			{
				LoadWorkflowDefs(workflowDefStream);
			}
		}

        /// <summary>
        /// Setup workflow definitions from a stream.
        /// </summary>
        /// <param name="processDefStream">The workflow definition stream.</param>
        public static void LoadWorkflowDefs(Stream processDefStream)
		{
			XmlDocument xmlDoc = new XmlDocument();
			// With a null resolver, no external resources referenced by the document are fetched
			// during Load.
			xmlDoc.XmlResolver = null;
			xmlDoc.Load(processDefStream);
			LoadWorkflowDefs(xmlDoc);
		}

        /// <summary>
        /// Setup workflow definitions from an XmlDocument.
        /// </summary>
        /// <param name="processDefs">The workflow definition XmlDocument.</param>
		public static void LoadWorkflowDefs(XmlDocument processDefs)
		{
			// Only the document's direct children are searched, so "Workflows" must sit at the top
			// level. When it is absent, nothing is loaded.
			XmlNode workflowsNode = GetNode(processDefs.ChildNodes, WORKFLOWS_ELEMENT);
            
            if (workflowsNode == null)
            {
                return;
            }
			// Children with any other name, including comments and whitespace nodes, are skipped.
			for (int i = 0; i < workflowsNode.ChildNodes.Count; i++)
			{
				if (workflowsNode.ChildNodes[i].Name == WORKFLOW_ELEMENT)
				{
					ProcessWorkflowNode(workflowsNode.ChildNodes[i]);
				}
			}
		}
        #endregion

        #region Private Create Methods


        private static void ProcessWorkflowNode(XmlNode workflowNode)
		{
			// Name, InitialState and DefaultRouting are required. A missing attribute makes the
			// indexer return null, so reading Value throws.
			string workflowName = workflowNode.Attributes["Name"].Value;
			string initialStateName = workflowNode.Attributes["InitialState"].Value;
			string defaultRoutingName = workflowNode.Attributes["DefaultRouting"].Value;

			// The workflow is created before any section is checked, so a definition without Roles
			// still leaves an empty workflow behind.
			Workflow workflow = Workflows.CreateWorkflow(workflowName);

			XmlNode rolesNode = GetNode(workflowNode.ChildNodes, WORKFLOW_ROLES_ELEMENT);
            if (rolesNode == null)
            {
                return;
            }
            Hashtable roles = CreateWorkflowRoles(workflow, rolesNode);


			XmlNode statesNode = GetNode(workflowNode.ChildNodes, WORKFLOW_STATES_ELEMENT);
            if (statesNode == null)
            {
                return;
            }
            // States are created before activities because each activity needs the state object
            // named by its NextState.
            Hashtable states = CreateWorkflowStates(workflow, initialStateName, statesNode);


			XmlNode activitiesNode = GetNode(workflowNode.ChildNodes, WORKFLOW_ACTIVITIES_ELEMENT);
            if (activitiesNode == null)
            {
                return;
            }
            Hashtable activites = CreateWorkflowActivities(workflow, states, roles, activitiesNode);

			// Linking activities to states needs both tables, so it has to run after the
			// activities exist.
			AddWorkflowStateActivities(states, activites, statesNode);


			XmlNode routingsNode = GetNode(workflowNode.ChildNodes, WORKFLOW_ROUTINGS);
            if (routingsNode == null)
            {
                return;
            }
            // Routings come last since their members refer to roles by name.
            CreateWorkflowRoutings(workflow, defaultRoutingName, roles, routingsNode);
		}


		private static void AddWorkflowStateActivities(Hashtable workflowStates, Hashtable workflowActivities, XmlNode workflowStatesNode)
		{
			for (int i = 0; i < workflowStatesNode.ChildNodes.Count; i++)
			{
				if (workflowStatesNode.ChildNodes[i].Name == "State")
				{
					XmlNode workflowStateNode = workflowStatesNode.ChildNodes[i];
					string stateName = workflowStateNode.Attributes["Name"].Value;
					WorkflowState state = (WorkflowState) workflowStates[stateName];

					for (int j = 0; j < workflowStateNode.ChildNodes.Count; j++)
					{
						if (workflowStateNode.ChildNodes[j].Name == "StateActivity")
						{
							string activityName = workflowStateNode.ChildNodes[j].Attributes["Name"].Value;
							// An activity name not defined under Activities yields null from the
							// Hashtable, and that value is passed on as is.
							WorkflowActivity activity = (WorkflowActivity)workflowActivities[activityName];

							Workflows.AddWorkflowStateActivity(state, activity);
						}
					}
				}
			}
		}


		private static void AddWorkflowActivityRoles(WorkflowActivity workflowActivity, Hashtable roles, XmlNode workflowActivityNode)
		{
			for (int i = 0; i < workflowActivityNode.ChildNodes.Count; i++)
			{
				if (workflowActivityNode.ChildNodes[i].Name == "ActivityRole")
				{
					XmlNode activityRoleNode = workflowActivityNode.ChildNodes[i];
					string roleName = activityRoleNode.Attributes["Name"].Value;

					// A role name not defined under Roles likewise gives null here.
					Workflows.AddWorkflowActivityRole(workflowActivity, (WorkflowRole)roles[roleName]);
				}
			}
		}


		private static Hashtable CreateWorkflowActivities(Workflow workflow, Hashtable workflowStates, Hashtable workflowRoles, XmlNode workflowActivitiesNode)
		{
			Hashtable activities = new Hashtable(10);

			for (int i = 0; i < workflowActivitiesNode.ChildNodes.Count; i++)
			{
				if (workflowActivitiesNode.ChildNodes[i].Name == "Activity")
				{
					XmlNode activityNode = workflowActivitiesNode.ChildNodes[i];

					string activityName = activityNode.Attributes["Name"].Value;
					string nextStateName = activityNode.Attributes["NextState"].Value;

					// A NextState naming no known state gives a null state. A repeated activity
					// name creates a second activity, and the table keeps only the later one.
					activities[activityName] = Workflows.CreateWorkflowActivity(workflow, activityName, (WorkflowState)workflowStates[nextStateName]);
					AddWorkflowActivityRoles((WorkflowActivity)activities[activityName], workflowRoles, activityNode);
				}
			}
			return activities;
		}


		private static Hashtable CreateWorkflowStates(Workflow workflow, string initialStateName, XmlNode workflowStatesNode)
		{
			Hashtable states = new Hashtable(10);

			for (int i = 0; i < workflowStatesNode.ChildNodes.Count; i++)
			{
				if (workflowStatesNode.ChildNodes[i].Name == "State")
				{
					XmlNode stateNode = workflowStatesNode.ChildNodes[i];

					string stateName = stateNode.Attributes["Name"].Value;
					// The comparison is exact and case-sensitive. If no State matches
					// InitialState, no state is created as initial.
					bool isInitialState = (stateName == initialStateName);

					states[stateName] = Workflows.CreateWorkflowState(workflow, stateName, isInitialState);
				}
			}
			return states;
		}


		private static Hashtable CreateWorkflowRoles(Workflow workflow, XmlNode workflowRolesNode)
		{
			Hashtable roles = new Hashtable(10);

			for (int i = 0; i < workflowRolesNode.ChildNodes.Count; i++)
			{
				if (workflowRolesNode.ChildNodes[i].Name == "Role")
				{
					XmlNode roleNode = workflowRolesNode.ChildNodes[i];
					string roleName = roleNode.Attributes["Name"].Value;
					bool isCaseRole = false;
					// CaseRole is optional and defaults to false. bool.Parse accepts "true" or
					// "false" in any case and throws FormatException for anything else.
					if (roleNode.Attributes["CaseRole"] != null)
					{
						isCaseRole = bool.Parse(roleNode.Attributes["CaseRole"].Value);
					}

					WorkflowRole role = Workflows.CreateWorkflowRole(workflow, roleName, isCaseRole);
					// A duplicate role name replaces the earlier entry, so later lookups find the
					// last role created.
					roles[roleName] = role;
				}
			}
			return roles;
		}


		private static Hashtable CreateWorkflowRoutings(Workflow workflow, string defaultRoutingName, Hashtable workflowRoles, XmlNode workflowRoutingsNode)
		{
			Hashtable routings = new Hashtable(10);

			for (int i = 0; i < workflowRoutingsNode.ChildNodes.Count; i++)
			{
				if (workflowRoutingsNode.ChildNodes[i].Name == "Routing")
				{
					XmlNode routingNode = workflowRoutingsNode.ChildNodes[i];
					string routingName = routingNode.Attributes["Name"].Value;
					WorkflowRouting routing = WorkflowRoutings.CreateWorkflowRouting(workflow, routingName);
					routings[routingName] = routing;

					AddWorkflowRoutingMembers(routing, workflowRoles, routingNode);
					// Each routing is activated only after its members and their roles have been
					// added.
					WorkflowRoutings.SetWorkflowRoutingActive(workflow, routing.Id, true);
				}
			}

			// If DefaultRouting names no routing in this workflow, the lookup gives null and no
			// default is set.
			WorkflowRouting defaultRouting = (WorkflowRouting)routings[defaultRoutingName];
            if (defaultRouting != null)
            {
                Workflows.SetWorkflowDefaultRouting(workflow, defaultRouting.Id);
            }

			return routings;
		}


		private static void AddWorkflowRoutingMembers(WorkflowRouting workflowRouting, Hashtable workflowRoles, XmlNode workflowRoutingNode)
		{
			for (int i = 0; i < workflowRoutingNode.ChildNodes.Count; i++)
			{
				if (workflowRoutingNode.ChildNodes[i].Name == "Member")
				{
					XmlNode memberNode = workflowRoutingNode.ChildNodes[i];
					// The User attribute holds a user's system name, which is resolved to a User
					// object before the member is added.
					string userName = memberNode.Attributes["User"].Value;

					User user = Users.GetUserBySystemName(userName);

					WorkflowRoutingMember member = WorkflowRoutings.AddWorkflowRoutingMember(workflowRouting, user);
					AddWorkflowRoutingMemberRoles(member, workflowRoles, memberNode);
				}
			}
		}

		private static void AddWorkflowRoutingMemberRoles(WorkflowRoutingMember workflowRoutingMember, Hashtable workflowRoles, XmlNode workflowRoutingMemberNode)
		{
			for (int i = 0; i < workflowRoutingMemberNode.ChildNodes.Count; i++)
			{
				if (workflowRoutingMemberNode.ChildNodes[i].Name == "Role")
				{
					XmlNode roleNode = workflowRoutingMemberNode.ChildNodes[i];
					string roleName = roleNode.Attributes["Name"].Value;

					// Member roles must name roles from the workflow's Roles section; unknown
					// names give null.
					WorkflowRoutings.AddWorkflowRoutingMemberRole(workflowRoutingMember, (WorkflowRole)workflowRoles[roleName]);
				}
			}
		}

        #endregion

        #region Private methods


		/// <summary>
		/// Exact name match on the given list only, without descending further. Returns the first
		/// match, or null when none exists.
		/// </summary>
		private static XmlNode GetNode(XmlNodeList nodeList, string name)
		{
			for (int i = 0; i < nodeList.Count; i++)
			{
				if (nodeList[i].Name == name)
				{
					return nodeList[i];
				}
			}
			return null;
		}


        #endregion

        #region Private member variables

		/// <summary>
		/// Element names are compared exactly and case-sensitively against these values.
		/// </summary>
		private static string WORKFLOWS_ELEMENT = "Workflows";
		private static string WORKFLOW_ELEMENT = "Workflow";
		private static string WORKFLOW_ROLES_ELEMENT = "Roles";
		private static string WORKFLOW_STATES_ELEMENT = "States";
		private static string WORKFLOW_ACTIVITIES_ELEMENT = "Activities";
		private static string WORKFLOW_ROUTINGS = "Routings";

        #endregion
	}
}
