/* IMPORTS*/

using System;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Core.WorkflowDef;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using System.IO;

namespace Connectivity.Core.Services
{
    /// <summary>
    /// Front end for workflow definitions, routings and cases. Methods with reference arguments
    /// reject null ones, and blank names, with CoreException(IllegalNullParam), then pass the call
    /// to static helpers such as WorkflowRoutings, WorkflowCases, WorkflowCaseRoutings and
    /// Workflows. The ServiceAPI attribute pairs RequiresNew with calls that create or change data
    /// and RequiresNone with lookups. It also pairs RequiresSystem with definitions and routings,
    /// and RequiresVault with cases and workflows.
    /// </summary>
    [Connectivity.Core.DataAccess.Service()]
    public class WorkflowService : System.ContextBoundObject
    {

        /// <summary>
        /// Loads workflow definitions from a file path. A path that is null, empty or
        /// whitespace-only is refused before WorkflowDefinition.LoadWorkflowDefs is called.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public bool RegisterWorkflowDefinitions(string fileSpec)
        {
            // Check for errors
            if (fileSpec == null || fileSpec.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Load the workflow definitions
            WorkflowDefinition.LoadWorkflowDefs(fileSpec);

            // Returns true whenever loading returns without throwing; a load failure reaches the
            // caller as an exception, not as false.
            return true;
        }


        /// <summary>
        /// Stream form of the same load, with the same result. Only null is refused, since a stream
        /// has no blank form.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public bool RegisterWorkflowDefinitions(Stream fileStream)
        {

            // Check for errors
            if (fileStream == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Load the workflow definitions
            WorkflowDefinition.LoadWorkflowDefs(fileStream);

            return true;
        }

        /// <summary>
        /// Creates a named routing for a workflow; routingName must contain at least one
        /// non-whitespace character.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public WorkflowRouting CreateWorkflowRouting(Workflow workflow, string routingName)
        {
            // Basic error checking
            if (workflow == null || routingName == null || routingName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Create and return the workflow routing
            return WorkflowRoutings.CreateWorkflowRouting(workflow, routingName);
        }

        /// <summary>
        /// Looks up a routing by workflow and name under the same argument rules as
        /// CreateWorkflowRouting. WorkflowRoutings.GetWorkflowRouting decides what comes back when
        /// nothing matches.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem)]
        public WorkflowRouting GetWorkflowRouting(Workflow workflow, string routingName)
        {
            // Basic error checking
            if (workflow == null || routingName == null || routingName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Get and return the workflow routing
            return WorkflowRoutings.GetWorkflowRouting(workflow, routingName);
        }

        /// <summary>
        /// Attaches an activity to a routing. Both objects are required, and requiresAllRespond is
        /// passed on unchanged.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public WorkflowRoutingActivity AddWorkflowRoutingActivity(WorkflowRouting workflowRouting, WorkflowActivity workflowActivity, bool requiresAllRespond)
        {
            // Basic error checking
            if (workflowRouting == null || workflowActivity == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Add the routing activity and return
            return WorkflowRoutings.AddWorkflowRoutingActivity(workflowRouting, workflowActivity, requiresAllRespond);
        }

        /// <summary>
        /// Adds a user as a member of a routing. Roles are attached to the returned member
        /// afterwards through AddWorkflowRoleToRoutingMember.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public WorkflowRoutingMember AddWorkflowRoutingMember(WorkflowRouting workflowRouting, User user)
        {
            // Basic error checking
            if (workflowRouting == null || user == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Add user and return
            return WorkflowRoutings.AddWorkflowRoutingMember(workflowRouting, user);
        }

        /// <summary>
        /// Returns the helper's own result, so a false here comes from
        /// WorkflowRoutings.AddWorkflowRoutingMemberRole rather than from this method.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem)]
        public bool AddWorkflowRoleToRoutingMember(WorkflowRoutingMember workflowRoutingMember, WorkflowRole workflowRole)
        {
            // Basic error checking
            if (workflowRoutingMember == null || workflowRole == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Add the role and return success
            return WorkflowRoutings.AddWorkflowRoutingMemberRole(workflowRoutingMember, workflowRole);
        }

        /// <summary>
        /// workflowObject is a plain id and is not checked, so zero or a negative value is passed
        /// on as is; only workflow and workflowRouting must be non-null.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault)]
        public WorkflowCase CreateWorkflowCase(Workflow workflow, WorkflowRouting workflowRouting, long workflowObject)
        {
            // Basic error checking
            if (workflow == null || workflowRouting == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Create and return the workflow case
            return WorkflowCases.CreateWorkflowCase(workflow, workflowRouting, workflowObject);
        }

        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault)]
        public WorkflowCase GetWorkflowCaseByEntity(long entityId)
        {
            // No argument check: any entity id, including zero, goes straight to the lookup.
            return WorkflowCases.GetWorkflowCaseByEntityId(entityId);

        }

        /// <summary>
        /// Activation is left to WorkflowCases.ActivateWorkflowCase; this method only refuses a
        /// null case.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault)]
        public WorkflowCase ActivateWorkflowCase(WorkflowCase workflowCase)
        {
            // Basic error checking
            if (workflowCase == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Activate workflow case and return
            return WorkflowCases.ActivateWorkflowCase(workflowCase);
        }

        /// <summary>
        /// All three arguments are required before the activity is executed on the case, and the
        /// member must be allowed to run it in the case's current state.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault)]
        public WorkflowCase ExecuteWorkflowCaseActivity(WorkflowCase workflowCase, WorkflowCaseRoutingMember routingMember, WorkflowActivity workflowActivity)
        {
            // Basic error checking
            if (workflowCase == null || routingMember == null || workflowActivity == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Only an activity of the case's current state that one of the member's roles may run is executed.
            bool allowed = false;
            // Scans the activities WorkflowCases reports for this member on this case and checks
            // whether the requested one is among them. The match is by Id rather than by
            // reference, so a separately loaded copy of the same activity is accepted.
            foreach (WorkflowActivity activity in WorkflowCases.GetWorkflowCaseRoutingMemberActivities(workflowCase, routingMember))
            {
                allowed |= activity.Id == workflowActivity.Id;
            }
            // An empty list from GetWorkflowCaseRoutingMemberActivities leaves allowed false, so
            // the call is refused.
            if (!allowed)
            {
                // Refusal raises WorkflowException(ActionDenied), a different exception from the
                // CoreException raised for missing arguments, so callers can tell the two cases
                // apart.
                throw new WorkflowException(WorkflowErrCodes.ActionDenied);
            }

            // Execute workflow case
            return WorkflowCases.ExecuteWorkflowCaseActivity(workflowCase, routingMember, workflowActivity);
        }

        /// <summary>
        /// Resolves an activity by name within the case; a blank name is refused like a null one.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault)]
        public WorkflowActivity GetWorkflowCaseActivity(WorkflowCase workflowCase, string activityName)
        {
            // Basic error checking
            if (workflowCase == null || activityName == null || activityName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Get activity from DB
            return WorkflowCases.GetWorkflowCaseActivity(workflowCase, activityName);
        }

        /// <summary>
        /// Finds the case-level routing member for a user, which is the object
        /// ExecuteWorkflowCaseActivity expects as its routingMember argument.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault)]
        public WorkflowCaseRoutingMember GetWorkflowCaseRoutingMember(WorkflowCase workflowCase, User user)
        {
            // Basic error checking
            if (workflowCase == null || user == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Get routing member from DB
            return WorkflowCaseRoutings.GetWorkflowCaseRoutingMember(workflowCase, user);
        }

        /// <summary>
        /// GetWorkflow
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault)]
        public Workflow GetWorkflow(string name)
        {
            // A name made only of whitespace counts as missing, as with the other name parameters.
            if ((name == null) || (name.Trim() == String.Empty))
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }
            // Returns whatever Workflows.GetWorkflow finds for the name. This is the workflow
            // argument that CreateWorkflowRouting, GetWorkflowRouting and CreateWorkflowCase
            // expect.
            return Workflows.GetWorkflow(name);
        }
        
    }
}
