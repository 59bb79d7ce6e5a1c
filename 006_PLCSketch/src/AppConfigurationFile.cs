using System;
using System.Collections;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// The user's Config.cfg (App.Load/Save through BinarySerializer): recent projects, most
    /// recent first, and the folders last used in the open dialogs.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class AppConfigurationFile
    {
        [BinSerializable(0)]
        public ArrayList LastProjects = new ArrayList();
        [BinSerializable(1)]
        public string LastProjectPath = "";
        [BinSerializable(2)]
        public string LastOpenPath = "";
        [BinSerializable(3)]
        public string LastADCTunePath = "";
        [BinSerializable(4)]
        public string LastGraphPath = "";
    }
}
