using System;
using System.Data.Common;
using RetryPolicy = Microsoft.Practices.EnterpriseLibrary.TransientFaultHandling.RetryPolicy;
using Microsoft.Practices.TransientFaultHandling;

namespace ValnoRex
{
	/// <summary>
	/// The retry policy of the report writes: three more tries, 1, 2 and 3 seconds apart, after a
	/// database or time-out error.
	/// </summary>
	internal static class RetryPolicyFactory
	{
		internal static RetryPolicy Create()
		{
			return new RetryPolicy(new DatabaseErrorDetectionStrategy(), new Incremental(3, TimeSpan.FromSeconds(1), TimeSpan.FromSeconds(1)));
		}

		private class DatabaseErrorDetectionStrategy : ITransientErrorDetectionStrategy
		{
			public bool IsTransient(Exception ex) => ex is DbException || ex is TimeoutException;
		}
	}
}
