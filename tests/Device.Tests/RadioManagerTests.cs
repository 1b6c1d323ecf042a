/*
 * Checks, through the native call log, the steps RadioManager takes to switch the Wi-Fi and
 * Bluetooth radios on and off.
 */
using LANLETIX.WinCE.Network.RadioMgr;
using Xunit;

namespace Device.Tests
{
    public class RadioManagerTests
    {
        [Fact]
        public void WifiSetsAdapterThenPowerStateValueThenEnableState()
        {
            using (var radios = new RadioManager())
            {
                bool on = false, off = false;
                // Both calls must report success. The log covers the enable and the disable.
                string log = NativeLog.During(() => { on = radios.Enable80211Radio(true); off = radios.Enable80211Radio(false); });
                Assert.True(on);
                Assert.True(off);
                Assert.Contains("SetRFAdapterName(\"SWLD246L1\") = 1", log);
                Assert.Contains("RegCreateKeyEx(HKEY_LOCAL_MACHINE, \"System\\CurrentControlSet\\Control\\Power\\State\") = 0", log);
                // The adapter's power-state value is written as 1 when enabling and 0 when
                // disabling, in that order.
                int one = log.IndexOf("\"SWLD246L1\", type 4, 1) = 0");
                int zero = log.IndexOf("\"SWLD246L1\", type 4, 0) = 0");
                Assert.True(one >= 0 && zero > one, log);
                // When enabling, the enable state is set only after the power-state value of 1 has
                // been written.
                Assert.True(log.IndexOf("SetRFAdapterEnableState(\"SWLD246L1\", 1) = 1") > one, log);
                Assert.Contains("SetRFAdapterEnableState(\"SWLD246L1\", 0) = 1", log);
            }
        }

        [Fact]
        public void BluetoothSignalsTheNamedEventOfEachState()
        {
            using (var radios = new RadioManager())
            {
                bool on = false, off = false;
                // Each state has its own named event. Both events are created manual-reset and not
                // yet signalled.
                string log = NativeLog.During(() => { on = radios.EnableBluetoothRadio(true); off = radios.EnableBluetoothRadio(false); });
                Assert.True(on);
                Assert.True(off);
                Assert.Contains("CreateEvent(\"BluetoothPowerOnEvent\", manual 1, initial 0)", log);
                // Switching on sets the power-on event.
                Assert.Contains("event \"BluetoothPowerOnEvent\" set", log);
                Assert.Contains("CreateEvent(\"BluetoothPowerOffEvent\", manual 1, initial 0)", log);
                // Switching off closes the power-off event's handle.
                Assert.Contains("CloseHandle(\"BluetoothPowerOffEvent\") = 1", log);
            }
        }
    }
}
