using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	
	public class Properties
	{
		#region fields
		const string ADD_PROPERTY_SP = "AddProperty";
		const string ADD_BIGPROPERTY_SP = "AddBigProperty";
		const string DELETE_PROPERTIES_SP = "DeleteProperties";
		const string COPY_PROPERTIES_SP = "CopyProperties";

		const int Success = 0;
		const int InvalidEntityId = 1;
		const int ReadOnlyProperty = 2;
		const int InvalidPropertyDefId = 3;
		#endregion
		
		
		#region private methods
		/// <summary>
		/// Fills AddProperty's cached parameter set in positional order: return value, entity id,
		/// property definition id, value.
		/// </summary>
		private static SqlParameter[]
		PrepareAddPropertyParam(long entityId, long propertyDefId, Object propertyValue,
								string dataType)
		{
			SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_SP, true);

			// Slot 0 is the procedure's return code, which AddProperty reads after execution.
			parameters[0].Value = ParameterDirection.ReturnValue;
			parameters[1].Value = entityId;
			parameters[2].Value = propertyDefId;

			if (propertyValue == null)
			{
				parameters[3].Value = DBNull.Value;
			}
			else
			{
				// Each unboxing cast must match the boxed type exactly, otherwise an
				// InvalidCastException is thrown.
				switch (dataType.ToLower())
				{
					case "tinyint":    // same as byte
						parameters[3].Value = (byte) propertyValue; 
						break;
					case "smallint":  // same as short
						parameters[3].Value = (short) propertyValue; 
						break;
					case "int":
						parameters[3].Value = (int) propertyValue;
						break;
					case "bigint":    // same as long
						parameters[3].Value = (long) propertyValue;
						break;
					case "real":       // Same as float
						parameters[3].Value = (float) propertyValue;
						break;
					case "float":      // Same as double
						parameters[3].Value = (double) propertyValue;
						break;
					case "float(53)": 
						parameters[3].Value = (double) propertyValue;
						break;
					case "datetime":
						// [SQL Server bug fix:]  If the passed-in value is MinValue, 
						// we must pass DBNull instead of the real value.
						// (Otherwise, you'll get reported the error "The conversion of a 
						// datetime2 data type to a datetime data type resulted in an out-of-
						// range value" by the SqlClient code during 
						// stored-procedure-arguments encoding.)
						if ((DateTime) propertyValue != DateTime.MinValue)
						{
							// Convert to UTC time before storing in database
							parameters[3].Value = ((DateTime)propertyValue).ToUniversalTime();
						}
						else
						{
							// We must treat MinValue as DBNull
							parameters[3].Value = DBNull.Value;
						}
						break;
					case "nvarchar":       // Varchar with Unicode support: strings are internally stored as UTF-16
						parameters[3].Value = (string) propertyValue;
						break;
					// ntext and image values never reach this path, because AddProperty sends them
					// to the big-property procedure.
					case "ntext":       // Same as nvarchar but with max length of 2GB
						parameters[3].Value = DBNull.Value;    
						break;
					case "bit":
						parameters[3].Value = (bool) propertyValue;
						break;
					case "uniqueidentifier":
						// Expects the guid as a string. A badly formed string throws
						// FormatException.
						Guid uidVal = new Guid((string)propertyValue);
						parameters[3].Value = uidVal;
						break;
					case "image":       // Same as varbinary
						parameters[3].Value = DBNull.Value;      
						break;
					default:
						// Unknown type, used DBNull as value
						parameters[3].Value = DBNull.Value;    
						break;
				}
			}

			return parameters;
		}


		/// <summary>
		/// Slot 3 holds image data, slot 4 holds ntext data, and slot 5 flags whether slot 3 is
		/// compressed (1) or not (0).
		/// </summary>
		private static SqlParameter[] PrepareAddBigPropertyParam(long entityId, long propertyDefId, 
			object propertyVal, string dataType)
		{
			SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(ADD_BIGPROPERTY_SP, true);

			parameters[0].Value = ParameterDirection.ReturnValue;
			parameters[1].Value = entityId;
			parameters[2].Value = propertyDefId;

			if (propertyVal == null)
			{
				parameters[3].Value = DBNull.Value;
				parameters[4].Value = DBNull.Value;
				parameters[5].Value = 0;
			}
			else
			{
				if (String.Compare(dataType, "image", true) == 0)
				{
					// Image bytes are stored compressed, so readers must decompress whenever the
					// flag in slot 5 is 1.
					byte[] compressed = ZipUtils.CompressBytes((byte[]) propertyVal);

					parameters[3].SqlDbType = SqlDbType.Image;
					// Size is set explicitly so the whole compressed buffer is sent.
					parameters[3].Size = compressed.Length;
					parameters[3].Value = compressed;
					parameters[4].Value = DBNull.Value;
					parameters[5].Value = 1;
				}
				else if (String.Compare(dataType, "ntext", true) == 0)
				{
					parameters[3].Value = DBNull.Value;
					parameters[4].SqlDbType = SqlDbType.NText;
					parameters[4].Value = propertyVal;
					parameters[5].Value = 0;
				}
			}
			return parameters;

		}
		#endregion
		
		
		#region public methods
		/// <summary>
		/// Throws for a null dataType before checking the value. A null value writes nothing, so it
		/// never clears an existing property.
		/// </summary>
		public static void AddProperty(long entityId,long propertyDefId,
									  Object propertyVal, string dataType)
		{
			if(dataType == null)
			{
				throw new ArgumentNullException();
			}

			// Silently return if null value specified
			if(propertyVal == null)
			{
				return;
			}
			
			string procName;
			SqlParameter[] spParams;
			
			// Use Big-Properties if value is of type NTEXT or IMAGE
			if (string.Compare(dataType, "ntext", true) == 0 || 
				string.Compare(dataType, "image", true) == 0)
			{
				procName = ADD_BIGPROPERTY_SP;
				spParams = PrepareAddBigPropertyParam(entityId, propertyDefId, propertyVal, dataType);
			}
			else
			{
				procName = ADD_PROPERTY_SP;
				spParams = PrepareAddPropertyParam(entityId, propertyDefId, propertyVal, dataType);
			}
					
			//Execute SP
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure,  procName, spParams);

			// Maps the procedure's return code to an error. Any unknown code is reported as a
			// database error.
			switch ((int)spParams[0].Value)
			{
				case Success:
					break;
				case InvalidEntityId:
					throw new EncodableException(CoreErrCodes.BadId);					
				case ReadOnlyProperty:
					throw new EncodableException(CorePropertyErrCodes.BadPropertyDefId);
				case InvalidPropertyDefId:
					throw new EncodableException(CorePropertyErrCodes.BadPropertyDefId);
				default:
					throw new EncodableException(CoreErrCodes.DatabaseError);
					
			}
		

		}
		
		
		/// <summary>
		/// Deletes multiple properties associated with an entity
		/// </summary>
		/// <param name="entityId">Entity Id</param>
		/// <param name="propertyDefIds">Property definition ids. If this parameter is null
		/// then all properties associated with the specified entity are to be deleted</param>
		/// 
		public static void DeleteProperties(long entityId, long[] propertyDefIds)
		{
			// This procedure is fetched without a return value slot, so parameters start at index
			// 0 and no result code is checked.
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(DELETE_PROPERTIES_SP);

			spParams[0].Value = entityId;
			// A null list deletes all of the entity's properties. Otherwise the ids are sent as
			// one comma-delimited string.
			spParams[1].Value = propertyDefIds == null ? null : DataUtils.ArrayToCommaDelimitedString(propertyDefIds);

			//Execute SP
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure,  DELETE_PROPERTIES_SP, spParams);

			return;
		}
		
		
		/// <summary>
		/// Copies the properties associated with an entity to another entity
		/// </summary>
		/// <param name="fromEntityId">Entity Id to copy properties from</param>
		/// <param name="toEntityId">Entity Id to copy properties to</param>
		public static void CopyProperties(long fromEntityId, long toEntityId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(COPY_PROPERTIES_SP, true);

			spParams[0].Value = ParameterDirection.ReturnValue;
			spParams[1].Value = fromEntityId;
			spParams[2].Value = toEntityId;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, COPY_PROPERTIES_SP, spParams);

			// Any nonzero return code is reported as a generic database error.
			if ((int)spParams[0].Value != Success)
			{
				throw new EncodableException(CoreErrCodes.DatabaseError);
			}
		}


		/// <summary>
		/// Each handler that accepts the request runs its own query. The results are concatenated
		/// in handler order, with null entries dropped.
		/// </summary>
		public static ArrayList Get(long[] entityIds, long[] propertyDefinitionIds, EntityClass entityClass)
		{
			ArrayList properties = new ArrayList();

			foreach (var handler in GetPropertyHandlers())
			{
				if (handler.Get(entityIds, propertyDefinitionIds, entityClass))
				{
					var builder = new SQLBuilder();
					builder.AddToSelectList(handler.PropertyList);
					builder.AddToTableSources(handler.SourceTables);
					builder.AddToTableJoins(handler.DependentTables, handler.FilterDuplicates);
					builder.AddToWhereConditions(handler.Conditions);
					builder.AddAuxiliaryTables(handler.AuxiliaryTables);

					foreach (object property in handler.BuildResultSet(builder.SQL))
					{
						if (property != null)
							properties.Add(property);
					}
				}
			}

			return properties;
		}


		/// <summary>
		/// Unlike Get, all accepting handlers contribute to one combined query.
		/// </summary>
		public static ArrayList Search(SearchCondition[] searchConditions, EntityClass entityClassId,
			bool latestOnly, long[] locationIds, long[] entityIds)
		{
			SQLBuilder builder = new SQLBuilder();

			List<PropertyHandler> handlers = GetPropertyHandlers();

			foreach (var handler in handlers)
			{
				// Each handler gets its own copy of the conditions, so one handler changing the
				// list does not affect the others.
				if (handler.Search(new List<SearchCondition>(searchConditions), 
					entityClassId, latestOnly, locationIds, entityIds))
				{
					builder.AddToSelectList(handler.PropertyList);
					builder.AddToTableSources(handler.SourceTables);
					builder.AddToTableJoins(handler.DependentTables, handler.FilterDuplicates);
					builder.AddToWhereConditions(handler.Conditions);
					builder.AddAuxiliaryTables(handler.AuxiliaryTables);
				}
			}

			// take the properties from the first handler
			PropertyHandler first = handlers[0];
			return first.BuildResultSet(builder.SQL);
		}


		/// <summary>
		/// A new handler set, sharing one Tables instance, is created per call, so handler state is
		/// never reused between queries.
		/// </summary>
		private static List<PropertyHandler> GetPropertyHandlers()
		{
			var handlers = new List<PropertyHandler>();

			var tables = new Tables();

			handlers.Add(new IntrinsicHandler(tables));
			handlers.Add(new NonIntrinsicHandler(tables));
			handlers.Add(new BigPropertyHandler(tables));
			handlers.Add(new PropertyGroupHandler(tables));
			handlers.Add(new FullContentHandler(tables));
			handlers.Add(new SearchRulesHandler(tables));
			handlers.Add(new UserTableHandler(tables));

			return handlers;
		}
		#endregion
	}
}
