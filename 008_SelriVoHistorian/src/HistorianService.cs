using System.Linq;

namespace SelriVo.Historian
{
	public class HistorianService : IHistorianService
	{		
		// Constructor
		public HistorianService()
		{
		}
		// Implement interface task pop
		public HistorianServiceResult Pop(string taskID, DBDiagnostic dbdiagnostic, out SampleCache data)
		{
			data = null;

			// Generate FB Engine
			FBHistorianEngine FBEngine = HistorianLibrary.GenFBEngine(taskID);
			// Null when no engine matches taskID; the caller then gets Failed, which it treats as
			// a lost connection.
			if (FBEngine != null)
			{
				// Increment pop counter
				FBEngine.m_diagnostic.ServicePops++;

				// Set diagnostic data from DB
				FBEngine.m_diagnostic.DBdiagnostic = dbdiagnostic;

				// Read sample
				data = FBEngine.Dequeue();

				// Call event for send in real-time diagnostic pack
				HistorianLibrary.PerformDiagnosticChanged(FBEngine.Configuration, FBEngine.m_diagnostic);

				// An empty queue still counts as a successful poll, so the caller waits and reads
				// again instead of reconnecting.
				if (data != null)
					return HistorianServiceResult.SuccessDataExists;
				else
					return HistorianServiceResult.SuccessNoData;

			}
			return HistorianServiceResult.Failed;
		}
	}
}
