// Short example for the radio manager: switches Wi-Fi and Bluetooth as its arguments say
// (radio-example wifi|bluetooth on|off ...) and prints what each call returned.
using System;
using LANLETIX.WinCE.Network.RadioMgr;

static class Program
{
    static int Main(string[] args)
    {
        bool valid = args.Length > 0 && args.Length % 2 == 0;
        for (int i = 0; valid && i < args.Length; i += 2)
            valid = (args[i] == "wifi" || args[i] == "bluetooth") && (args[i + 1] == "on" || args[i + 1] == "off");
        if (!valid)
        {
            Console.Error.WriteLine("usage: RadioExample.exe wifi|bluetooth on|off [...]");
            return 2;
        }
        using (var radios = new RadioManager())
        {
            for (int i = 0; i < args.Length; i += 2)
            {
                bool on = args[i + 1] == "on";
                bool result = args[i] == "wifi" ? radios.Enable80211Radio(on) : radios.EnableBluetoothRadio(on);
                Console.WriteLine("{0} {1}: {2}", args[i], args[i + 1], result);
            }
        }
        return 0;
    }
}
