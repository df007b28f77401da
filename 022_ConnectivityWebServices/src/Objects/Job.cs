/*
 * Converts server-side jobs into objects whose id and interval are written as XML attributes. The
 * id is kept as its string form.
 */
using System;
using System.Collections;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using System.Security.Principal;
using System.Runtime.CompilerServices;
using Connectivity.Core.Util;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("Job")]
	public class Job
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public string			m_id = String.Empty;

        [System.Xml.Serialization.XmlAttribute(AttributeName = "Interval")]
		public string			m_interval = "0:0:0:0";

		public Job()
		{
		}

		public Job(Connectivity.Core.Objects.Job job)
		{
			if ((job == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.Job));
			m_id = job.Id.ToString();
			m_interval = job.Interval;
		}

		/// <summary>
		/// The result is returned through the out parameter. It stays null for an empty list;
		/// otherwise it holds one converted job per item.
		/// </summary>
		static public void SetArray(out Job[] jobArr, ArrayList jobArrList)
		{
			jobArr = null;

			// ArrayList.ToArray with a type throws InvalidCastException if any item is not a
			// server-side Job. A null item passes this step but then throws in the constructor.
			Connectivity.Core.Objects.Job[] srvSideJobArr =
				(Connectivity.Core.Objects.Job[])jobArrList.ToArray(typeof(Connectivity.Core.Objects.Job));

			if (srvSideJobArr.Length > 0)
			{
				jobArr = new Job[srvSideJobArr.Length];
				for (int counter = 0; counter < srvSideJobArr.Length; counter++)
				{
					jobArr[counter] = new Job(srvSideJobArr[counter]);
				}
			}

		}
	}
}
