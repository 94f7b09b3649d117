/*
 * Wraps a watchdog device driver behind properties and methods by sending DeviceIoControl requests
 * on the handle held by the CEDevice base. Property getters go through GetParam, which maps a
 * parameter type to a read control code and reads a 4-byte integer from an unmanaged buffer.
 * Setters go through SetParam, which writes the value into such a buffer and sends the matching
 * write code. Each property keeps a cached field that changes only when the driver call succeeds,
 * so a failed call returns or keeps the last known value. Strobe and reboot are sent directly,
 * with no buffers.
 */
using System;
using System.Runtime.InteropServices;

namespace Advantech.WinCE.Driver
{
    public class Watchdog : CEDevice
    {
        #region "Private Area"

        /// <summary>
        /// Parameter types that pick the control code inside this class; not every type is mapped
        /// in both directions, since CHIPTYPE and REBOOT appear only in GetParam and DISABLE only
        /// in SetParam.
        /// </summary>
        internal const int WDT_PARAM_TIMEOUT = 0; 	// Parameter Type = Timeout
        internal const int WDT_PARAM_CHIPTYPE = 1; // Parameter Type = Chip set type - Read Only
        internal const int WDT_PARAM_ENABLE = 2; 	// Parameter Type = Timer Enable
        internal const int WDT_PARAM_DISABLE = 3; 	// Parameter Type = Timer Disable - Write Only
        internal const int WDT_PARAM_REBOOT = 4; 	// Parameter Type = Timer Reboot - Read Only


        /// <summary>
        /// Last values confirmed by the driver; they start as false or 0 and are what the
        /// properties return when a later driver call fails.
        /// </summary>
        private bool m_Enable;
        private bool m_Reboot;
        private int m_TimeOut;
        private int m_ChipType;

        /// <summary>
        /// Both buffers are passed as raw pointers, so callers allocate and free the unmanaged
        /// memory themselves.
        /// </summary>
        [DllImport("coredll.dll")]
        static extern bool DeviceIoControl(IntPtr hDevice, UInt32 dwIoControlCode, IntPtr lpInBuffer, UInt32 nInBufferSize, [Out] IntPtr lpOutBuffer, UInt32 nOutBufferSize, ref UInt32 lpBytesReturned, IntPtr lpOverlapped);

        // Gets the Parameter value specified by iParamType
        private Boolean GetParam(int iParamType, ref int iGetVal)
        {
            Boolean lbRetVal = false;
            if (this.handle != IntPtr.Zero)
            {
                UInt32 dwBytesReturned = 0;
                int nTempData = 0;
                // Four bytes hold one Int32, which matches the Marshal.SizeOf(nTempData) size
                // passed to the driver below.
                IntPtr nTempBuffer = Marshal.AllocHGlobal(4);
                if (nTempBuffer.Equals(null))
                {
                    return false;
                }

                UInt32 dwioctrl = 0;
                switch (iParamType)
                {
                    case WDT_PARAM_TIMEOUT:
                        // For example, the read-timeout code is (0x22 << 16) | (0x903 << 2) =
                        // 0x0022240C, because the access and method values are both 0.
                        dwioctrl = WDTCTL.IOCTL_WDT_GET_TIMEOUT;
                        break;
                    case WDT_PARAM_CHIPTYPE:
                        dwioctrl = WDTCTL.IOCTL_WDT_GET_CHIPSET_TYPE;
                        break;
                    case WDT_PARAM_ENABLE:
                        dwioctrl = WDTCTL.IOCTL_WDT_GET_ENABLE_STATUS;
                        break;
                    case WDT_PARAM_REBOOT:
                        dwioctrl = WDTCTL.IOCTL_WDT_GET_REBOOT_STATUS;
                        break;
                }
                try
                {
                    // No input buffer is sent and the driver fills the output buffer; callers use
                    // iGetVal only when this call returns true.
                    lbRetVal = DeviceIoControl(this.handle, dwioctrl, IntPtr.Zero, 0, nTempBuffer, (UInt32)Marshal.SizeOf(nTempData), ref dwBytesReturned, IntPtr.Zero);
                    iGetVal = Marshal.ReadInt32(nTempBuffer);
                }
                finally
                {
                    // Freed in finally so the unmanaged buffer is released even if the driver call
                    // or the read throws.
                    Marshal.FreeHGlobal(nTempBuffer);
                }
            }
            return lbRetVal;
        }

        // Sets the given Parameter (iParamType) to the specified value (iSetVal)
        private Boolean SetParam(int iParamType, Int32 iSetVal)
        {
            Boolean lbRetVal = false;
            if (this.handle != IntPtr.Zero)
            {
                UInt32 dwBytesReturned = 0;
                int nTempData = 0;
                IntPtr nTempBuffer = Marshal.AllocHGlobal(4);
                if (nTempBuffer.Equals(null))
                {
                    return false;
                }

                // The value is written before the call because the driver reads it from the input
                // buffer; no output buffer is passed.
                Marshal.WriteInt32(nTempBuffer, iSetVal);
                UInt32 dwioctrl = 0;
                switch (iParamType)
                {
                    case WDT_PARAM_TIMEOUT:
                        dwioctrl = WDTCTL.IOCTL_WDT_SET_TIMEOUT;
                        break;
                    case WDT_PARAM_ENABLE:
                        dwioctrl = WDTCTL.IOCTL_WDT_ENABLE;
                        break;
                    case WDT_PARAM_DISABLE:
                        dwioctrl = WDTCTL.IOCTL_WDT_DISABLE;
                        break;
                }
                try
                {
                    lbRetVal = DeviceIoControl(this.handle, dwioctrl, nTempBuffer, (UInt32)Marshal.SizeOf(nTempData), IntPtr.Zero, 0, ref dwBytesReturned, IntPtr.Zero);
                }
                finally
                {
                    Marshal.FreeHGlobal(nTempBuffer);
                }
            }
            return lbRetVal;
        }

        #endregion

        #region "Public Area"
        public Watchdog()
        {
            m_TimeOut = 0;
            m_ChipType = 0;
            m_Enable = false;
            m_Reboot = false;
        }

        /// <summary>
        /// gets/sets the watchdog timeout
        /// </summary>
        public int TimeOut
        {
            get
            {
                int val = 0;
                // On failure the getter falls back to the cached value, which is still 0 if no
                // read or write has succeeded yet.
                if (GetParam(WDT_PARAM_TIMEOUT, ref val))
                {
                    m_TimeOut = val;
                }
                return m_TimeOut;
            }

            set
            {
                // The cache is updated only after the driver accepts the new timeout.
                if (SetParam(WDT_PARAM_TIMEOUT, value))
                {
                    m_TimeOut = value;
                }
            }
        }

        /// <summary>
        /// Gets the watchdog chip type
        /// </summary>
        public int ChipType
        {
            get
            {
                int val = 0;
                if (GetParam(WDT_PARAM_CHIPTYPE, ref val))
                {
                    m_ChipType = val;
                }
                return m_ChipType;
            }
        }

        /// <summary>
        /// gets/sets the watchdog enable/disable
        /// </summary>
        public bool Enable
        {
            get
            {
                int val = 0;
                if (GetParam(WDT_PARAM_ENABLE, ref val))
                {
                    // Only 1 counts as enabled; any other returned value, such as 2, reads as
                    // disabled.
                    if (1 == val)
                    {
                        m_Enable = true;
                    }
                    else
                    {
                        m_Enable = false;
                    }
                }
                return m_Enable;
            }

            set
            {
                if (true == value)
                {
                    // Enabling and disabling use separate control codes, and the value 1 or 0 is
                    // still sent as the 4-byte input.
                    if (SetParam(WDT_PARAM_ENABLE, 1))
                    {
                        m_Enable = value;
                    }
                }
                else
                {
                    if (SetParam(WDT_PARAM_DISABLE, 0))
                    {
                        m_Enable = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets the watchdog was rebooted or not
        /// </summary>
        public bool Reboot
        {
            get
            {
                int val = 0;
                if (GetParam(WDT_PARAM_REBOOT, ref val))
                {
                    // Same rule as Enable: only a returned 1 sets the reboot flag.
                    if (1 == val)
                    {
                        m_Reboot = true;
                    }
                    else
                    {
                        m_Reboot = false;
                    }
                }

                return m_Reboot;
            }
        }


        /// <summary>
        /// Strobe the watchdog.
        /// </summary>
        public bool WDT_Strobe()
        {
            // Unlike the parameter helpers, strobe and reboot pass no buffers, so nothing is
            // allocated or freed.
            Boolean lbRetVal = false;
            UInt32 dwBytesReturned = 0;
            if (this.handle != IntPtr.Zero)
            {
                lbRetVal = DeviceIoControl(this.handle, WDTCTL.IOCTL_WDT_STROBE, IntPtr.Zero, 0, IntPtr.Zero, 0, ref dwBytesReturned, IntPtr.Zero);
            }

            return lbRetVal;
        }

        /// <summary>
        /// Reboot system.
        /// </summary>
        public bool WDT_Reboot()
        {
            Boolean lbRetVal = false;
            UInt32 dwBytesReturned = 0;
            if (this.handle != IntPtr.Zero)
            {
                // Returns false without a driver call when no handle is open; otherwise the
                // driver's result is passed straight through.
                lbRetVal = DeviceIoControl(this.handle, WDTCTL.IOCTL_WDT_REBOOT, IntPtr.Zero, 0, IntPtr.Zero, 0, ref dwBytesReturned, IntPtr.Zero);
            }

            return lbRetVal;
        }


        #endregion
    }
}
