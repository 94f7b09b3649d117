/*
 * Opens a Windows CE device by path through coredll's CreateFileW with read-write access and no
 * sharing, exposes the native handle through handle, and releases it with CloseHandle; OpenDevice
 * must succeed before CloseDevice has anything to close.
 */
using System;
using System.Runtime.InteropServices;

namespace Advantech.WinCE
{
	public class CEDevice
	{
		#region "windows ce_internal constants"
		internal const uint FILE_SHARE_READ = 1u;
		internal const uint FILE_SHARE_WRITE = 2u;
		internal const uint OPEN_EXISTING = 3u;
		internal const uint GENERIC_READ = 2147483648u;
		internal const uint GENERIC_WRITE = 1073741824u;
		internal const int INVALID_HANDLE_VALUE = -1;
		/// <summary>
		/// Holds zero while no device is open.
		/// </summary>
		private IntPtr m_DevHandle;     //device handle
		#endregion "windows ce_internal constants"
		#region "windows ce_declare winAPI function"
		[DllImport("coredll.dll", EntryPoint="CreateFileW")]
		private static extern IntPtr CECreateFileW(string lpFileName, uint dwDesiredAccess, uint dwShareMode, IntPtr lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, IntPtr hTemplateFile);

        [DllImport("coredll.dll", EntryPoint = "CloseHandle")]
        private static extern bool CloseHandle(IntPtr hObject);
		#endregion "windows ce_declare winAPI function"
		public CEDevice()
		{
			m_DevHandle = new IntPtr();
		}
		public virtual bool OpenDevice (string path)  {
			bool returnValue = false;
			// windows CE open device
			m_DevHandle = CECreateFileW(path, GENERIC_WRITE | GENERIC_READ, 0u, IntPtr.Zero, OPEN_EXISTING, 0u, IntPtr.Zero);

			// CreateFileW signals failure with -1, so the handle is reset to zero and the method
			// returns false.
			if (m_DevHandle == new IntPtr(INVALID_HANDLE_VALUE))
			{
				m_DevHandle = IntPtr.Zero;
			}
			else
			{
				returnValue = true;
			}
			return returnValue;
		}

		/// <summary>
		/// Returns false if CloseHandle fails, leaving the handle unchanged.
		/// </summary>
		public virtual bool CloseDevice ()  {
			bool returnValue = false;
			// windows CE close device
			if (CloseHandle(handle)) {
				// Cleared only after a successful close.
				m_DevHandle = IntPtr.Zero;
				returnValue = true;
			}
			return returnValue;
		}
		public IntPtr handle {
			get { return m_DevHandle; }
		}
	}
}
