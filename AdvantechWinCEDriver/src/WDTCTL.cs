using System;

namespace Advantech.WinCE.Driver
{
    internal class WDTCTL
    {
        const uint METHOD_BUFFERED = 0;
        const uint FILE_ANY_ACCESS = 0;
        const uint FILE_DEVICE_UNKNOWN = 0x00000022;   // CTL_CODE Device types

        private static uint CTL_CODE(uint DeviceType, uint Function, uint Method, uint Access)
        {
            return (((DeviceType) << 16) | ((Access) << 14) | ((Function) << 2) | (Method));
        }

        #region "Definition IOCTRL - Watch dog related"
        public static UInt32 IOCTL_WDT_ENABLE = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x900, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to enable the timer
        public static UInt32 IOCTL_WDT_DISABLE = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x901, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to disable the timer
        public static UInt32 IOCTL_WDT_STROBE = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x902, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to strobe the timer
        public static UInt32 IOCTL_WDT_GET_TIMEOUT = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x903, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to get timeout value
        public static UInt32 IOCTL_WDT_SET_TIMEOUT = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x904, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to set timeout value
        public static UInt32 IOCTL_WDT_REBOOT = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x905, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Reboot system
        public static UInt32 IOCTL_WDT_GET_CHIPSET_TYPE = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x906, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to get chipset type
        public static UInt32 IOCTL_WDT_GET_ENABLE_STATUS = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x907, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to get Timer Enable/Disable status
        public static UInt32 IOCTL_WDT_GET_REBOOT_STATUS = CTL_CODE(FILE_DEVICE_UNKNOWN, 0x908, METHOD_BUFFERED, FILE_ANY_ACCESS);
        //Use to get have Reboot or not
        #endregion
    }
}
