// Stand-in for the Enterprise Library 6 Transient Fault Handling block's RetryPolicy, which no
// registry serves: the served Transient Fault Handling Core does the retrying.
using Microsoft.Practices.TransientFaultHandling;

namespace Microsoft.Practices.EnterpriseLibrary.TransientFaultHandling
{
    public class RetryPolicy : Microsoft.Practices.TransientFaultHandling.RetryPolicy
    {
        public RetryPolicy(ITransientErrorDetectionStrategy errorDetectionStrategy, RetryStrategy retryStrategy)
            : base(errorDetectionStrategy, retryStrategy)
        {
        }
    }
}
