/*
 * Process step that rebuilds the JSON output. OnStart trims the task's Value1 and Value2, resolves
 * them to absolute paths, logs both and calls Address.BuildJSON. It logs success, or it writes the
 * exception message to the debug log instead of rethrowing.
 */
using System;
using System.Web;
using System.Web.Configuration;
using Renmenex.ContentUpdate;
using Renmenex.Utility;

namespace MapSearch
{
	public class Script : ProcessBase
	{
		public override void OnStart()
		{
			string jsonPath = CUUtility.GetAbsolutePath(Task.Value1.Trim());
			string jsonPathLive = CUUtility.GetAbsolutePath(Task.Value2.Trim());
			
			WriteMessage(string.Format("JSON file path: {0}", jsonPath));
			WriteMessage(string.Format("JSON file path live: {0}", jsonPathLive));
	
			try
			{
				Address address= new Address();
                address.BuildJSON(jsonPath, jsonPathLive);
					
				WriteMessage("Finish building JSON script");
			}
			catch (Exception ex)
			{
				WriteMessageDebug(string.Format("Error when build JSON script: {0}", ex.Message));
			}
		}
	}
}
