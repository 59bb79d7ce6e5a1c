/*
 * Holds database diagnostics that the DB engine fills and passes to the service with each Pop
 * call.
 */
using System;
using System.ServiceModel;

namespace SelriVo.Historian
{
    public class DBDiagnostic
    {
		/// <summary>
		/// Rows in the historian table, kept in step after each successful insert.
		/// </summary>
		public Int32 DBSize;

		public Int32 DBMaxSamples;

		public Int32 AvgTime;
    }
}
