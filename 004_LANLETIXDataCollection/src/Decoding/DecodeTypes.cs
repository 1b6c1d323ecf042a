using System;

namespace LANLETIX.DataCollection.Decoding
{
    /// <summary>Result codes of the decoder DLL.</summary>
    public enum Result
    {
        RESULT_SUCCESS = 0,
        RESULT_ERR_NOTCONNECTED = 1,
        RESULT_ERR_NODECODE = 2,
        RESULT_ERR_CANCEL = 3,
        RESULT_ERR_NOTRIGGER = 4,
        RESULT_ERR_BADREGION = 5,
        RESULT_ERR_SMARTIMAGETOOLARGE = 6,
    }

    /// <summary>The scan engine the decoder drives; NONE when none answers.</summary>
    public enum EngineID
    {
        NONE = -1,
        DECODE_ENGINE = 0,
        IMAGER_IT4000_ENGINE = 1,
        IMAGER_IT4100_ENGINE = 2,
        IMAGER_IT4300_ENGINE = 3,
        IMAGER_IT5100_ENGINE = 4,
        IMAGER_IT5300_ENGINE = 5,
        IMAGER_IT5000_VGA_ENGINE = 6,
        IMAGER_IT5000_VGA_PSOC_ENGINE = 7,
    }

    public enum DecodeMode
    {
        DM_STANDARD = 0,
    }

    public enum ImageFormat
    {
        IF_RAW_BINARY = 0,
    }

    /// <summary>Which speaker sounds the result of a scan.</summary>
    public enum AudioDevice
    {
        SND_STANDARD = 1,
        SND_FRONT_SPEAKER = 2,
        SND_STD_AND_FRONT = 3,
    }

    /// <summary>
    /// What follows a scan typed into a window: the values serve both as characters (tab, enter)
    /// and as virtual-key codes.
    /// </summary>
    public enum VirtualKeyTermEnum
    {
        VK_NONE = 0,
        VK_TAB = 9,
        VK_ENTER = 13,
        VK_FOCUSNEXT = 0x27,
        VK_FOCUSPREV = 0x25,
    }

    /// <summary>The key that triggers a scan, as a virtual-key code; 0 for none.</summary>
    public enum TriggerKeyEnum
    {
    }

    /// <summary>One scan's result as the decoding control reports it.</summary>
    public struct DecodeMsg
    {
        public Result rResult;
        public string pchMessage;
        public byte[] rawData;
        public string chCodeID;
        public string chSymLetter;
        public string chSymModifier;
        public int nLength;

        public void ClearStruct()
        {
            this = default(DecodeMsg);
        }
    }

    public class DecodeEventArgs : EventArgs
    {
        public DecodeEventArgs(DecodeMsg msg)
        {
            DecodeMsg = msg;
        }

        public DecodeMsg DecodeMsg { get; }
    }

    public delegate void DecodeEventHandler(object sender, DecodeEventArgs e);

    public class DecodeException : Exception
    {
        public DecodeException(Result result) : base("Decoder error " + result)
        {
        }
    }
}
