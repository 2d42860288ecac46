using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;

namespace bravelia.Helpers
{
    /// <summary>
    /// abstract class for dll wrapping
    /// </summary>
    public abstract class DLLWrapper : IDisposable
    {
        #region Native API
        [DllImport("kernel32.dll")]
        static extern bool FreeLibrary(nint hLibModule);
        [DllImport("kernel32.dll")]
        static extern nint LoadLibrary(string dllToLoad);
        [DllImport("kernel32.dll")]
        protected static extern nint GetProcAddress(nint module, string name);
        [DllImport("kernel32.dll")]
        protected static extern nint GetProcAddress(nint module, uint ordinal);
        [DllImport("kernel32.dll")]
        static extern uint GetModuleFileName(nint hModule, StringBuilder lpFilename, uint nSize);
        #endregion

        protected nint mHandle = IntPtr.Zero;
        private FileVersionInfo mFileVersionInfo;
        private string mFilePath;
        public string FilePath { get => mFilePath; private set => mFilePath = value; }
        public string FileVersion => mFileVersionInfo?.FileVersion ?? string.Empty;

        public DLLWrapper(string pathToDLL)
        {
            FilePath = pathToDLL;
            // On failure nothing is kept and an ArgumentException is thrown, so a constructed
            // wrapper always starts with a valid handle.
            mHandle = LoadLibrary(pathToDLL);

            if (mHandle == IntPtr.Zero)
            {
                throw new ArgumentException("Failed to load " + pathToDLL + "!");
            }

            // dll version or if missing file version will be used later
            try
            {
                // Any failure here leaves mFileVersionInfo null, so FileVersion returns an empty
                // string; a path longer than the buffer also ends up that way.
                var sb = new StringBuilder(256);
                // Asks for the path of the module actually loaded, which may differ from pathToDLL
                // when the DLL search order found it.
                GetModuleFileName(mHandle, sb, (uint)sb.Capacity);
                mFileVersionInfo = FileVersionInfo.GetVersionInfo(sb.ToString());
            }
            catch { }
        }

        /// <summary>
        /// creates a delegate based on an API function in a C/C++ DLL
        /// </summary>
        public static T createDelegate<T>(nint procAddress) where T : class
        {
            // T must be a non-generic delegate type whose signature matches the native function;
            // otherwise the call throws or the native call fails.
            return Marshal.GetDelegateForFunctionPointer(procAddress, typeof(T)) as T;
        }

        /// <summary>
        /// creates a delegate based of a C/C++ exported DLL API function
        /// </summary>
        public T createDelegate<T>(string functionName) where T : class
        {
            var proc = IntPtr.Zero;
            // Returns null when the library has been freed or the export does not exist, so
            // callers must check the delegate before invoking it.
            if (mHandle == IntPtr.Zero || (proc = GetProcAddress(mHandle, functionName)) == IntPtr.Zero)
            {
                return default(T);
            }
            return createDelegate<T>(proc);
        }

        /// <summary>
        /// creates a delegate based of a C/C++ exported DLL API function
        /// </summary>
        public T createDelegate<T>(uint ordinal) where T : class
        {
            var proc = IntPtr.Zero;
            if (mHandle == IntPtr.Zero || (proc = GetProcAddress(mHandle, ordinal)) == IntPtr.Zero)
            {
                return default(T);
            }
            return createDelegate<T>(proc);
        }

        /// <summary>
        /// destructor 
        /// </summary>
        ~DLLWrapper()
        {
            // Frees the library when Dispose was never called.
            this.Dispose(false);
        }

        /// <summary>
        /// to be called from within the destructor and this classes Dispose method
        /// </summary>
        /// <param name="dispose">false - if dispose is called from within the destructor</param>
        /// <remarks>releases DLL from memory - attention, that all created threads in unmanaged components should have been disposed before calling the GC!</remarks>
        public void Dispose(bool dispose)
        {
            // The zero check makes repeated calls harmless; delegates created earlier must not be
            // called after the library is freed.
            if (mHandle != IntPtr.Zero)
            {
                // release DLL from memory
                FreeLibrary(mHandle);
                mHandle = IntPtr.Zero;
            }
        }

        /// <summary>
        /// disposes all resources
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);  // finalizer no longer needed
        }
    }
}
