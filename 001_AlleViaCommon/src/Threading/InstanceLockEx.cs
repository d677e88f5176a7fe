using System;
using System.Linq;
using System.Threading; 
using Mutex = System.Threading.Mutex;
using File = System.IO.File;
using FileAccess = System.IO.FileAccess;
using FileShare = System.IO.FileShare;
using FileSystemWatcher = System.IO.FileSystemWatcher;
using FileStream = System.IO.FileStream;
using FileMode = System.IO.FileMode;
using Path = System.IO.Path; 
using System.IO.MemoryMappedFiles;
using static AlleVia.Common.Windows.PInvoke;
using System.Runtime.InteropServices;

namespace AlleVia.Common.Threading
{
    /// <summary>
    /// Allows instance locking in multithreaded applications ONLY.
    /// </summary>
    /// <remarks>
    /// Supports simple message forwarding from new instance to the first instance and flash its window in taskbar.
    /// </remarks>
    public sealed class InstanceLockEx: IDisposable
    {
        private MemoryMappedFile memoryMappedFile = null;
        private string memoryMappedFileHash = null;
        private Mutex locker = null;
        private string mutexHash = null;

        /// <summary>
        /// Shows if the instance is first in current session.
        /// </summary>
        public bool IsFirstInstance { get; private set; }

        /// <summary>
        /// Constructs a new instance of current session.
        /// </summary>
        /// <param name="hash">Hash for session synchronization.</param>
        public InstanceLockEx(string hash)
        {
            mutexHash = "mutex" + hash;
            memoryMappedFileHash = "mmf" + hash;
        }

        /// <summary>
        /// Tries to restore existing instance handle.
        /// </summary>
        /// <param name="handle">Restored handle.</param>
        private bool TryRestoreExistingInstanceHandle(out IntPtr handle)
        {
            // Without shared memory nothing is read, and the out value stays zero.
            handle = IntPtr.Zero;
            if (memoryMappedFile == null)
                return false;

            try
            {
                // The named mutex serializes access to the slot across processes.
                locker.WaitOne();
                using (MemoryMappedViewAccessor accessor = memoryMappedFile.CreateViewAccessor(0, IntPtr.Size, MemoryMappedFileAccess.Read))
                {
                    // Reads the pointer-sized handle at offset 0; it is zero if the first instance
                    // has not stored one yet.
                    accessor.Read(0, out handle);
                }
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                locker.ReleaseMutex();
            }
        }

        /// <summary>
        /// Tries to store instance handle in current memory mapped file.
        /// </summary>
        /// <param name="handle">Handle of current instance.</param>
        public bool TryStoreInstanceHandle(IntPtr handle)
        {
            if (memoryMappedFile == null)
                return false;

            try
            {
                locker.WaitOne();
                using (MemoryMappedViewAccessor accessor = memoryMappedFile.CreateViewAccessor(0, IntPtr.Size, MemoryMappedFileAccess.Write))
                {
                    // Overwrites the single slot, so the last stored handle wins.
                    accessor.Write<IntPtr>(0, ref handle);
                }
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                locker.ReleaseMutex();
            }
        }

        /// <summary>
        /// Tries to acquire lock for the first instance.
        /// </summary>
        public bool TryAcquireFirstInstanceLock()
        {
            bool isFirst;
            // The mutex is not owned on creation. isFirst is true only when this call created the
            // named mutex, and the mutex is used afterwards only to guard the shared handle slot.
            locker = new Mutex(false, mutexHash, out isFirst);
            // The shared block is one pointer in size. If it cannot be created or opened it stays
            // null, and storing or restoring the handle returns false.
            try { memoryMappedFile = MemoryMappedFile.CreateOrOpen(memoryMappedFileHash, IntPtr.Size); } catch { }
            return IsFirstInstance = isFirst;
        }

        /// <summary>
        /// Tries to flash (without bringing on top) an existing instance in the taskbar. 
        /// </summary>
        public bool TryFlashExistingInstanceInTaskbar()
        {
            // The first instance has no other instance to flash.
            if (IsFirstInstance)
                return false;

            IntPtr existingHandle;
            if (TryRestoreExistingInstanceHandle(out existingHandle))
            {
                // TRAY with TIMERNOFG flashes only the taskbar button until the window comes to
                // the foreground. A timeout of 0 uses the default cursor blink rate.
                FLASHWINFO fw = new FLASHWINFO
                {
                    cbSize = Convert.ToUInt32(Marshal.SizeOf(typeof(FLASHWINFO))),
                    hwnd = existingHandle,
                    dwFlags = FLASHW_FLAGS.TRAY | FLASHW_FLAGS.TIMERNOFG,
                    uCount = UInt32.MaxValue,
                    dwTimeout = 0
                };

                FlashWindowEx(ref fw);
            }

            return false;
        }

        /// <summary>
        /// Releases lock.
        /// </summary>
        public void Dispose()
        {
            // Closing releases this process's handles; the named objects persist while any other
            // process still holds them.
            if (locker != null)
                locker.Close();

            if (memoryMappedFile != null)
                memoryMappedFile.Dispose(); 
        }
    }
}
