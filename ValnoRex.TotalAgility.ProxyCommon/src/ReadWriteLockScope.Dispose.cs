namespace ValnoRex
{
    public partial class ReadWriteLockScope
    {
        /// <summary>
        /// Releases the lock that EnterRead or EnterWrite took; does nothing when none was taken.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isLocked)
            {
                if (_lock.IsWriteLockHeld)
                {
                    _lock.ExitWriteLock();
                }
                else
                {
                    _lock.ExitReadLock();
                }
                _isLocked = false;
            }
        }
    }
}
