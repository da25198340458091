using System.Xml.Serialization;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Content of the blacklist file VSLink&lt;IL&gt;.dll once decrypted (claBlacklistRoot): the
    /// product it belongs to, the version it was made for and the blacklisted keys, each list one
    /// text searched with Contains.
    /// </summary>
    [XmlRoot("blacklist")]
    public class claXMLBlacklist
    {
        [XmlElement("body")]
        public claXMLBlacklistBody Body = new claXMLBlacklistBody();
    }

    public class claXMLBlacklistBody
    {
        [XmlElement("il")]
        public byte IL;

        [XmlElement("file-version")]
        public string FileVersion = "";

        [XmlElement("keys-cp")]
        public claXMLBlacklistListe Keys_CP = new claXMLBlacklistListe();

        [XmlElement("keys-sln")]
        public claXMLBlacklistListe Keys_SLN = new claXMLBlacklistListe();

        [XmlElement("ca-mono")]
        public claXMLBlacklistListe CA_Mono = new claXMLBlacklistListe();

        [XmlElement("ca-sln")]
        public claXMLBlacklistListe CA_SLN = new claXMLBlacklistListe();
    }

    public class claXMLBlacklistListe
    {
        [XmlText]
        public string Text = "";
    }
}
