// Stands in for the web server (IIS): the object living in the site's application domain that runs requests.
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Hosting;

namespace WebHost
{
	[Serializable]
	public class RequestData
	{
		public string Verb;
		public string RawUrl;
		public string Protocol;
		public string RemoteAddress;
		public int RemotePort;
		public string LocalAddress;
		public int LocalPort;
		public string[] HeaderNames;
		public string[] HeaderValues;
		public byte[] Body;
	}

	[Serializable]
	public class ResponseData
	{
		public int Status = 200;
		public string StatusDescription;
		public List<string> HeaderNames = new List<string>();
		public List<string> HeaderValues = new List<string>();
		public byte[] Body;
	}

	public class Host : MarshalByRefObject
	{
		public override object InitializeLifetimeService()
		{
			return null;
		}

		public ResponseData Process(RequestData request)
		{
			Worker worker = new Worker(request);
			HttpRuntime.ProcessRequest(worker);
			return worker.WaitForResponse();
		}

		public void Stop()
		{
			HostingEnvironment.InitiateShutdown();
		}
	}
}
