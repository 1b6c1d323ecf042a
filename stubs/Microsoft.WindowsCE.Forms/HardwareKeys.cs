// Stand-in for Microsoft.WindowsCE.Forms' HardwareKeys: the application keys, numbered as the key codes they send.
namespace Microsoft.WindowsCE.Forms
{
    public enum HardwareKeys
    {
        ApplicationKey1 = 193,
        ApplicationKey2 = 194,
        ApplicationKey3 = 195,
        ApplicationKey4 = 196,
        ApplicationKey5 = 197,
        ApplicationKey6 = 198
    }
}
