/*
 * Wraps a caller-owned ReaderWriterLockSlim so that a read or write lock taken through EnterRead
 * or EnterWrite is released by Dispose at the end of a using block.
 */
using System;
using System.Threading;

namespace ValnoRex
{
    public partial class ReadWriteLockScope : IDisposable
    {
        private readonly ReaderWriterLockSlim _lock;
        private bool _isLocked;

        public ReadWriteLockScope(ReaderWriterLockSlim readerWriterLock)
        {
            _lock = readerWriterLock;
        }

        public void EnterRead()
        {
            _lock.EnterReadLock();
            // Set only after the lock call returns, so a throw while entering leaves it false.
            _isLocked = true;
        }

        public void EnterWrite()
        {
            _lock.EnterWriteLock();
            _isLocked = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
