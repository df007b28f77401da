using System;
using System.Collections;
using System.Collections.Generic;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Wraps property-constraint upkeep for one entity class: every add, update or delete of a
	/// constraint clears the failures it owned and re-tests the affected tip iterations so the
	/// failure records stay in step with the rules.
	/// </summary>
	[DataAccess.Service()]
	public class PropertyService : ContextBoundObject
	{
		private EntityClass m_EntityClass;
		
		public PropertyService(EntityClass entityClass)
		{
			m_EntityClass = entityClass;
		}
		
		private PropertyService()
		{
		}

		/// <summary>
		/// Helper method to find a PropertyDefinition by Id
		/// </summary>
		/// <param name="propertyDefId"></param>
		/// <returns></returns>
		[DataAccess.ServiceAPI(Objects.TransactionReqs.RequiresNone)]
		public PropertyDefinition FindPropertyDefinition(long propertyDefId)
		{
			PropertyDefinition candidate = null;
			// A linear scan over the definitions of this entity class; an id that belongs to
			// another class, or to none, returns null rather than throwing.
			foreach (PropertyDefinition   propdef in PropertyDefinitions.GetPropertyDefinitions(m_EntityClass, PropertyDefinitions.GetOptions.Default))
			{
				if (propdef.Id == propertyDefId)
				{
					candidate = propdef;
					break;
				}
			}
			return candidate;
		}

		[DataAccess.ServiceAPI(Objects.TransactionReqs.Requires)]
		public PropertyConstraint AddPropertyConstraint(long propertyDefId, long entityTypeId, PropertyConstraintType constraintType, String expression)
		{
			// Both checks run before anything is written, so a bad expression or entity type
			// leaves the stored constraints and failures untouched.
			this.ValidateExpression(constraintType, expression);
			this.ValidateEntityType(entityTypeId);
			// Only a typed constraint (id above zero) can shadow a default one; for the default id
			// -1 there is nothing to look up.
			PropertyConstraint oldDefaultConstraint = entityTypeId > 0 ? GetDefaultConstraint(propertyDefId, constraintType) : null;

      //if new constraint has theh ssame propertydef and constraint type as an TypedConstraint, clean up constraint failures of defaut contraint otherwise FK constraint
      //will throw error
      if (oldDefaultConstraint != null)
      {
        // The old default's failures must go before the typed constraint is added, or the insert
        // trips a foreign-key error on the failure rows.
        PropertyConstraints.DeletePropertyConstraintFailuresByConstraintIds(new long[] { oldDefaultConstraint.Id });
      }
      
      PropertyConstraint newConstraint = PropertyConstraints.AddPropertyConstraint(propertyDefId, entityTypeId, constraintType, expression);
			// The new constraint is tested first, then the old default is re-tested so that entity
			// types still governed by it get their failures back.
			this.TestConstraint(newConstraint);
			if (oldDefaultConstraint != null)
			{
				this.TestConstraint(oldDefaultConstraint);
			}
			return newConstraint;
		}

		[DataAccess.ServiceAPI(Objects.TransactionReqs.Requires)]
		public void DeletePropertyConstraint(long propertyConstraintId)
		{
			PropertyConstraint constraint = PropertyConstraints.GetPropertyConstraintById(propertyConstraintId);
			if (constraint == null)
			{
				// Nothing has been deleted yet when this throws, so a bad id leaves the data
				// unchanged.
				throw new CoreException(CoreErrCodes.BadId);
			}
			//First remove Pending items of this PropertyConstraintId
			PropertyConstraints.DeletePropertyConstraintFailuresByConstraintIds(new long[] { constraint.Id });
			//Finally Remove PropertyConstraint 
			PropertyConstraints.DeletePropertyConstraint(constraint.Id);
			// Removing a typed constraint can make a default constraint of the same property and
			// kind effective again for that type, so the default is re-tested against that type's
			// iterations only.
			if (constraint.TypeId != EntityType.DefaultId)
			{
				//need to retest so as to consider Default property constraint
				//if any present since not expected to exists regardless of
				//the state Typed or UnTyped constraints.
				foreach (PropertyConstraint propconstraint in PropertyConstraints.GetAllPropertyConstraints())
				{
					if (propconstraint.PropertyDefId == constraint.PropertyDefId
						&& propconstraint.ConstraintType == constraint.ConstraintType
						&& propconstraint.TypeId == EntityType.DefaultId)
					{
						TestConstraint(propconstraint, constraint.TypeId);
						// At most one default constraint is expected for each property and
						// constraint kind, so the first match ends the search.
						break;
					}
				}
			}
		}

		[DataAccess.ServiceAPI(Objects.TransactionReqs.Requires)]
		public PropertyConstraint UpdatePropertyConstraint(long propertyConstraintId, String expression)
		{
			PropertyConstraint constraint = PropertyConstraints.GetPropertyConstraintById(propertyConstraintId);
			if (constraint == null)
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			// The expression is validated against the stored constraint kind; the kind itself
			// cannot be changed here.
			this.ValidateExpression(constraint.ConstraintType, expression);
			
			//delete constraint failures as they are no longer valid, TestConstraint will re-test and possibly regerate them or not
			PropertyConstraints.DeletePropertyConstraintFailuresByConstraintIds(new long[] { constraint.Id });
			
			PropertyConstraint updatedConstraint = PropertyConstraints.UpdatePropertyConstraint(constraint.Id, expression);
			this.TestConstraint(updatedConstraint);
			return updatedConstraint;
		}

		/// <summary>
		/// Test a list of Iteration for effective PropertyConstraints the results are: 
		/// 1) either delete old PropertyConstraintFailures or 
		/// 2) delete old PropertyConstraintFailures and add new PropertyConstraintFailures
		/// </summary>
		/// <param name="iterations"></param>
		[DataAccess.ServiceAPI(Objects.TransactionReqs.Requires)]
		public ArrayList TestConstraints(List<Iteration> iterations)
		{
			ArrayList hasFailures = new ArrayList();
			// A null or empty list yields an empty result and writes nothing to the database.
			if (iterations == null || iterations.Count == 0)
			{
				return hasFailures;
			}

			List<long> typeids = new List<long>();//Typeids that need looking up
			List<long> masterids = new List<long>();//used for PropertyConstraintFailures
			Hashtable hashTypes = new Hashtable();

			ArrayList typedIterationList;
			foreach (Iteration iteration in iterations)
			{
				// Iterations are grouped by type id; an untyped one (a file's) under the default
				// type id, whose effective constraints are the default ones.
				long iterationTypeId = iteration.TypeId ?? EntityType.DefaultId;
				typedIterationList = hashTypes[iterationTypeId] as ArrayList;
				if (typedIterationList == null)
				{
					typedIterationList = new ArrayList();
				}
				typedIterationList.Add(iteration);
				hashTypes[iterationTypeId] = typedIterationList;					// update for current typeid
				if (!typeids.Contains(iterationTypeId))
				{
					typeids.Add(iterationTypeId);
				}
				// The same master can appear more than once; duplicates are only passed on to the
				// delete call.
				masterids.Add(iteration.MasterId);
			}

			Hashtable lookupTypedConstraints = new Hashtable();//typeId: arrraylist Of TypedConstraints
			ArrayList effectiveConstraints; //Only for a specific EntityTypeID

			foreach (long typeid in typeids)
			{
				effectiveConstraints = PropertyConstraints.GetEffectivePropertyConstraintsByEntityTypeId(typeid);
				if (effectiveConstraints != null && effectiveConstraints.Count > 0)
				{
					// Only types that have constraints are cached, so a missing key later means
					// the type has nothing to test.
					lookupTypedConstraints[typeid] = effectiveConstraints;
				}
			}

			//zero out constraint failures for these masters
			PropertyConstraints.DeletePropertyConstraintFailures(masterids.ToArray());

			foreach (long typeid in typeids)
			{
				typedIterationList = hashTypes[typeid] as ArrayList;
				List<long> iterationIds = new List<long>();
				for (int iteration = 0; iteration < typedIterationList.Count; iteration++)
				{
					iterationIds.Add((typedIterationList[iteration] as Iteration).IterationId);
				}

				effectiveConstraints = lookupTypedConstraints[typeid] as ArrayList;

				if (effectiveConstraints != null && effectiveConstraints.Count > 0)
				{
					List<long> propertyDefIds = new List<long>();
					foreach (PropertyConstraint propertyContraint in effectiveConstraints)
					{
						if (!propertyDefIds.Contains(propertyContraint.PropertyDefId))
						{
							propertyDefIds.Add(propertyContraint.PropertyDefId);
						}
					}

					// A single query fetches only the constrained properties for every iteration
					// of this type.
					ArrayList properties = Connectivity.Core.DataAccess.Properties.Get(iterationIds.ToArray(), propertyDefIds.ToArray(), this.m_EntityClass);
					if (properties != null && properties.Count > 0)
					{
						Hashtable hashEntityIds = new Hashtable();
						ArrayList propertiesEntityId;
						foreach (PropertyInstance prop in properties)
						{
							propertiesEntityId = hashEntityIds[prop.EntityId] as ArrayList;
							if (propertiesEntityId == null)
							{
								propertiesEntityId = new ArrayList();
							}
							propertiesEntityId.Add(prop);
							hashEntityIds[prop.EntityId] = propertiesEntityId;
						}

						foreach (Iteration iteration in typedIterationList)
						{
							effectiveConstraints = lookupTypedConstraints[typeid] as ArrayList;
							// Properties are keyed by entity id, which is matched against the
							// iteration id here.
							ArrayList iterationProperties = hashEntityIds[iteration.IterationId] as ArrayList;
							if (effectiveConstraints != null && iterationProperties != null)
							{
								foreach (PropertyConstraint propertyConstraint in effectiveConstraints)
								{
									object val = null;
									foreach (PropertyInstance propInstance in iterationProperties)
									{
										if (propInstance.PropertyDefinitionId == propertyConstraint.PropertyDefId)
										{
											// There is no break, so if the same definition appears
											// twice the last value read wins.
											val = propInstance.Value;
										}
									}
									// When the property is absent the value stays null, and
									// IsValid decides whether a missing value counts as a failure.
									if (!propertyConstraint.IsValid(val))
									{
										hasFailures.Add(new PropertyConstraintFailure(propertyConstraint.Id, iteration.MasterId));
									}
								}
							}
						}
					}
				}
			}
			if (hasFailures.Count > 0)
			{
				// All failures from every type are inserted in one call at the end.
				PropertyConstraints.AddPropertyConstraintFailures((PropertyConstraintFailure[])hasFailures.ToArray(typeof(PropertyConstraintFailure)));
			}
			return hasFailures;
		}

		/// <summary>
		/// Tests the effective Entity Types for the PropertyConstraint passed in. Entity types are only effective when PropertyConstraint.TypeId=defaulttypeid 
		/// or PropertyConstraint.TypeId == one of the EffectiveEntityTypes
		/// 
		/// This method gets all EntityTypes that have this PropertyConstraint effective. For each EntityType, it select all PropertyValues for the PropertyDefinition
		/// for which the PropertyConstraint applies and tests it. If fails, it delets the constraint_failures for that Iteration for this PropertyConstraint and Regenerate PropertyConstraintFailures or changes the Value
		/// of the constraint_failure that already exists for the PropertyConstaint and Iteration.
		/// </summary>
		/// <param name="propertyConstraint"></param>
		/// <returns></returns>
		public void TestConstraint(PropertyConstraint propertyConstraint)
		{
			List<Iteration> assocIterations = new List<Iteration>();
			///get all EntityTypes that have this PropertyConstraint effective
			foreach (long entityTypeId in EntityTypes.GetEntityTypeIdsWherePropertyConstraintIsEffective(propertyConstraint.Id))
			{
				// Only tip iterations are tested. A type reached through several effective paths
				// adds its iterations more than once.
				assocIterations.AddRange(EntityTypes.GetAllTipIterationsByEntityTypeId(entityTypeId));
			}

			TestConstraint(propertyConstraint, assocIterations);
		}

		public void TestConstraint(PropertyConstraint propertyConstraint, long entityTypeId)
		{
			TestConstraint(propertyConstraint, EntityTypes.GetAllTipIterationsByEntityTypeId(entityTypeId));
		}

		#region privates

		/// <summary>
		/// This does not delete existing failures; callers clear them first, or the rows collect on
		/// every run.
		/// </summary>
		private void TestConstraint(PropertyConstraint propertyConstraint, List<Iteration> iterations)
		{
			List<long> iterationIds = new List<long>();
			foreach (Iteration iteration in iterations)
			{
				iterationIds.Add(iteration.IterationId);
			}

			ArrayList properties = Connectivity.Core.DataAccess.Properties.Get(iterationIds.ToArray(), new long[] { propertyConstraint.PropertyDefId }, this.m_EntityClass);
			Hashtable hashEntityIds = new Hashtable();
			ArrayList propertiesEntityId;
			// This assumes Properties.Get never returns null; unlike the batch method above, it is
			// not checked here.
			foreach (PropertyInstance prop in properties)
			{
				propertiesEntityId = hashEntityIds[prop.EntityId] as ArrayList;
				if (propertiesEntityId == null)
				{
					propertiesEntityId = new ArrayList();
				}
				propertiesEntityId.Add(prop);
				hashEntityIds[prop.EntityId] = propertiesEntityId;
			}

			List<PropertyConstraintFailure> propFailures = new List<PropertyConstraintFailure>();
			foreach (Iteration iteration in iterations)
			{
				propertiesEntityId = hashEntityIds[iteration.IterationId] as ArrayList;

				object val = null;
				if (propertiesEntityId != null && propertiesEntityId.Count > 0)
				{
					foreach (PropertyInstance propInstance in propertiesEntityId)
					{
						if (propInstance.PropertyDefinitionId == propertyConstraint.PropertyDefId)
						{
							val = propInstance.Value;
							break;
						}
					}
				}
				// An iteration that has no value for the property is tested with null, just as in
				// the batch method.
				if (!propertyConstraint.IsValid(val))
				{
					propFailures.Add(new PropertyConstraintFailure(propertyConstraint.Id, iteration.MasterId));
				}
			}
			if (propFailures.Count > 0)
			{
				PropertyConstraints.AddPropertyConstraintFailures(propFailures.ToArray());
			}
		}

		private PropertyConstraint GetDefaultConstraint(long propertyDefId, PropertyConstraintType constraintType)
		{
			foreach (PropertyConstraint defaultConstraint in PropertyConstraints.GetDefaultPropertyConstraints())
			{
				if (defaultConstraint.PropertyDefId == propertyDefId && defaultConstraint.ConstraintType == constraintType)
				{
					return defaultConstraint;
				}
			}
			return null;
		}

		private void ValidateExpression(PropertyConstraintType constraintType, String expression)
		{
			if (expression == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// The 50-character limit is checked before the expression is parsed.
			if (expression.Length > 50)//arbitrary number
			{
				throw new EncodableException(CorePropertyErrCodes.InvalidConstraintExpression);
			}
			if (!PropertyConstraint.IsValidConstraintExpression(constraintType, expression))
			{
				throw new EncodableException(CorePropertyErrCodes.InvalidConstraintExpression);
			}
		}

		private void ValidateEntityType(long entityTypeId)
		{
			// The only accepted values are -1, which means the default constraint for all types,
			// and positive ids of entity types that exist. Zero and any other negative value are
			// rejected.
			if (entityTypeId <= 0 && entityTypeId != -1)
			{
				throw new EncodableException(CorePropertyErrCodes.InvalidPropertyConstraintEntityTypeId);
			}
			if (entityTypeId > 0)
			{
				EntityType entityType = null;
				foreach (EntityType cand in EntityTypes.GetAllEntityTypes())
				{
					if (cand.Id == entityTypeId)
					{
						entityType = cand;
						break;
					}
				}
				if (entityType == null)
				{
					throw new EncodableException(CorePropertyErrCodes.InvalidPropertyConstraintEntityTypeId);
				}

			}
		}

		#endregion
	}
}
