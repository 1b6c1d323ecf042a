/*
 * Switches two radios on or off through native calls. Enable80211Radio hands the adapter name to a
 * native WiFi library, writes the wanted state under a power-state registry key with that name as
 * the value name, then asks the library to apply it. EnableBluetoothRadio instead signals one of
 * two named events and waits a second when the signal succeeds. Instances hold only fixed names,
 * and disposal only sets a flag.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace LANLETIX.WinCE.Network.RadioMgr
{
    #region Enumerations
    /// <summary>
    /// SetRegistryKeyValue casts HKEY_LOCAL_MACHINE unchecked to int, so the set top bit turns into
    /// a negative IntPtr that carries the predefined root handle value.
    /// </summary>
    enum HKEYS : uint
    {
        HKEY_CLASSES_ROOT = 0x80000000,
        HKEY_CURRENT_USER = 0x80000001,
        HKEY_LOCAL_MACHINE = 0x80000002,
        HKEY_USERS = 0x80000003,
        HKEY_PERFORMANCE_DATA = 0x80000004,
        HKEY_PERFORMANCE_TEXT = 0x80000050,
        HKEY_PERFORMANCE_NLSTEXT = 0x80000060,
        HKEY_CURRENT_CONFIG = 0x80000005,
    }

    #endregion
    public class RadioManager : IDisposable
    {
        #region Constructors
        public RadioManager()
        {
        }
        /// <summary>
        /// Finalizer path of the dispose pattern; it passes false because managed objects may
        /// already be collected.
        /// </summary>
        ~RadioManager()
        {
            Dispose(false);
        }
        #endregion

        #region Imports
        [DllImport("lanletixWiFiApi.dll", SetLastError = true)]
        private static extern int LANLETIXSetRFAdapterName([In] string adapterName);
        [DllImport("lanletixWiFiApi.dll", SetLastError = true)]
        private static extern int LANLETIXSetRFAdapterEnableState([In] int bEnable);


        /// <summary>
        /// These are registry access masks; keyWrite is the one passed as samDesired when the key
        /// is opened.
        /// </summary>
        private const int keyRead = 0x20019;
        private const int keyWrite = 0x20006;
        [DllImport("CoreDLL.DLL", SetLastError = true)]
        static extern int RegCloseKey(IntPtr hKey);
        [DllImport("CoreDLL.DLL", SetLastError = true)]
        static extern int RegCreateKeyEx(IntPtr hKey, string lpSubKey, int Reserved, string lpClass, int dwOptions, int samDesired, IntPtr lpSecurityAttributes, ref IntPtr phkResult, ref int lpdwDisposition);
        [DllImport("CoreDLL.DLL", SetLastError = true)]
        static extern int RegSetValueEx(IntPtr hKey, string lpValueName, int Res1, int dwType, ref int nValue, int cbData);

        [DllImport("CoreDLL.DLL", SetLastError = true)]
        static extern IntPtr CreateEvent(IntPtr security, int bManualReset, int bInitialState, string eventName);

        [DllImport("KernelLib.dll", SetLastError = true)]
        static extern int LANLETIXSetEvent(IntPtr hHandle);

        [DllImport("CoreDLL.DLL", SetLastError = true)]
        static extern IntPtr CloseHandle(IntPtr hHandle);
        #endregion

        #region PrivateMembers
        /// <summary>
        /// The same string is the adapter name given to the WiFi library and the registry value
        /// name, so both uses change together.
        /// </summary>
        private string m_adapterName = "SWLD246L1";
        private string m_radioRegistryKey = @"System\CurrentControlSet\Control\Power\State";
        private string m_bluetoothOnEventName = "BluetoothPowerOnEvent";
        private string m_bluetoothOffEventName = "BluetoothPowerOffEvent";
        #endregion
       
        #region IDisposable Pattern

        #region Data Members

        private bool disposed = false;

        #endregion

        #region Public Methods

        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) has already run, so the finalizer is not needed.
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Protected Methods

        protected virtual void Dispose(bool disposing)
        {
            // Nothing is released here; disposed is set on every call, so repeated calls do
            // nothing more.
            if (!this.disposed)
            {
            }
            disposed = true;
        }
    
        #endregion

        #endregion

        #region PrivateMethods
        /// <summary>
        /// Opens or creates the key under HKEY_LOCAL_MACHINE, writes nValue as a 4-byte REG_DWORD
        /// (type 4), then closes the key. It returns true only when both native calls return 0; for
        /// example, writing 1 to value SWLD246L1 under the power-state key.
        /// </summary>
        bool SetRegistryKeyValue(string path, string valueName, int nValue)
        {
            bool result = false;
            try
            {
                IntPtr hKey = new IntPtr(unchecked((int)HKEYS.HKEY_LOCAL_MACHINE));
                IntPtr hValue = new IntPtr();
                int disposition = 0;

                int nReturn = RegCreateKeyEx(hKey, path, 0, string.Empty, 0, keyWrite, System.IntPtr.Zero, ref hValue, ref disposition);
                if (nReturn == 0)
                {
                    nReturn = RegSetValueEx(hValue, valueName, 0, 4, ref nValue, 4);

                    if (nReturn == 0)
                    {
                        result = true;
                    }

                    // The key is closed whether or not the write succeeded, but only on this
                    // branch because hValue is valid only after a successful open.
                    RegCloseKey(hValue);
                }
                
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return result;
        }
        #endregion

        
        #region PublicMethods
        /// <summary>
        /// Returns true whenever none of the three calls throws; their native return codes do not
        /// affect the result.
        /// </summary>
        public bool Enable80211Radio(bool bEnable)
        {
            bool result = false;
            try
            {
                int enable = bEnable ? 1 : 0;

                LANLETIXSetRFAdapterName(m_adapterName);

                
                // Records 1 or 0 under the adapter's name before the library applies the state.
                SetRegistryKeyValue(m_radioRegistryKey,m_adapterName, enable);

                LANLETIXSetRFAdapterEnableState(enable); 

                result = true;
            }
            catch (Exception)
            {

                throw;
            }
            return result;
        }

        /// <summary>
        /// Returns false only when no event handle was obtained.
        /// </summary>
        public bool EnableBluetoothRadio(bool bEnable)
        {
            bool result = false;
            try
            {
                IntPtr hEvent = IntPtr.Zero;

                if (bEnable)
                {
                    // CreateEvent makes a manual-reset, initially unsignaled event with this name,
                    // or opens the existing event of that name.
                    hEvent = CreateEvent(IntPtr.Zero, 1, 0, m_bluetoothOnEventName);
                }
                else
                {
                    hEvent = CreateEvent(IntPtr.Zero, 1, 0, m_bluetoothOffEventName);

                }

                if (hEvent != IntPtr.Zero)
                {
                    // A positive return counts as success and blocks this thread for 1000 ms
                    // before the handle is closed.
                    if (LANLETIXSetEvent(hEvent) > 0)
                    {
                        Thread.Sleep(1000);
                    }

                    CloseHandle(hEvent);

                    // Set once a handle exists, even if signalling returned zero.
                    result = true;
                }
            }
            catch (Exception)
            {
                
                throw;
            }
            return result;
        }

        #endregion
    }

}
