namespace CalreVo.Kernel
{
    /// <summary>Where claXmlIniManager looks for its file.</summary>
    public enum eXmlIniLocation
    {
        ThisPath,
        ApplicationFolder,
        UserFolder
    }

    /// <summary>Key derivation domains of ClaCryptographie. The protocol of the Elnovia service and its
    /// clients uses the same 8-character key form as the client/server domain, hence the shared value.</summary>
    public enum eDomaineCrypto
    {
        client_serveur = 1,
        Composant_ElnoviaCADX10 = client_serveur,
        CRYPTO_VAS = client_serveur
    }

    public enum eVSLogicielTableur
    {
        Aucun = 0,
        Excel = 1,
        OpenOfficeCalc = 2
    }

    /// <summary>After Aucune, one value per image of frmMsgBox.ImageList1, in its key order.</summary>
    public enum eMsgBoxIcon
    {
        Aucune = 0,
        OK,
        Information,
        Exclamation,
        Warning,
        Critical,
        Erreur
    }

    public enum eMsgBoxResult
    {
        Button1 = 1,
        Button2,
        Button3,
        Button4
    }

    public enum ePrintAdjustment
    {
        None,
        Page,
        Width
    }

    /// <summary>Values of WMI Win32_NetworkAdapter.NetConnectionStatus (a UInt16).</summary>
    public enum eNetWorkConnectionStatus : ushort
    {
        Disconnected = 0,
        Connecting = 1,
        Connected = 2
    }

    /// <summary>The log interface that claJournal implements.</summary>
    public interface IclaJournal
    {
    }
}
