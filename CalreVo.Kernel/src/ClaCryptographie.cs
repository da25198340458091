/*
 * Wraps one TripleDES key and IV and uses them to encrypt or decrypt strings (as Base64 text),
 * DataRow columns, string lists, XML elements and whole streams. Either constructor builds the key
 * material and stores it in _TDES_SP, which every other method reads. String results are left in
 * _chaine_encryptee or _chaine_decryptee and are also returned by the Get_Chaine_* helpers. The
 * column and list methods go through those helpers, which call EncrypteChaine and DecrypteChaine.
 * EncrypteXMLElement writes EncryptedData elements that DecrypteXMLDoc later reads back with the
 * same key.
 */
using System;
using System.IO;
using System.Xml;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Data;
using System.Collections.Generic;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;



namespace CalreVo.Kernel
{
    public class ClaCryptographie
    {
        private string _chaine_encryptee = "";
        private string _chaine_decryptee = "";
        private string _ErrorMsg = "";
        /// <summary>
        /// Created only by a constructor whose length and domain checks pass. When a check fails it
        /// stays null, so the string methods return false through their catch and the XML and
        /// stream methods throw.
        /// </summary>
        private TripleDESCryptoServiceProvider _TDES_SP;

        /// <summary>
        /// Derives a 24-character key from an 8-character secret for the client_serveur domain. A
        /// wrong length or any other domain value shows a message box and returns before the
        /// provider is created.
        /// </summary>
        public ClaCryptographie(eDomaineCrypto p_DomaineCrypto, string p_Cle8)
        {
            string wKey;
            string wIV;

            if (p_Cle8.Length != 8)
            {
                Interaction.MsgBox("[Internal error] Longueur clé erronée !", MsgBoxStyle.OkOnly);
                return;
            }
            if (p_DomaineCrypto == eDomaineCrypto.client_serveur)
            {
                // Génération de la clé de cryptage à partir de "p_Cle8"
                wKey = p_Cle8[3].ToString() + "PHKA" + p_Cle8[1].ToString();
                wKey += "PHB" + p_Cle8[7].ToString() + p_Cle8[2].ToString();
                wKey += "PC" + p_Cle8[6].ToString();
                wKey += "P" + p_Cle8[0].ToString() + p_Cle8[4].ToString();
                wKey += "PHE" + p_Cle8[5].ToString() + "PF=";
                // Clé de cryptage codée sur 24 octets

                // Le vecteur des paramètres fait 8 octets
                wIV = "IVPLACE=";
            }

            else
            {
                Interaction.MsgBox("[Internal error] Domaine Crypto erroné !", MsgBoxStyle.OkOnly);
                return;
            }

            _TDES_SP = new TripleDESCryptoServiceProvider();
            _TDES_SP.Key = Encoding.UTF8.GetBytes(wKey);
            _TDES_SP.IV = Encoding.UTF8.GetBytes(wIV);
        }

        /// <summary>
        /// Takes the key and IV text directly. The lengths are checked in characters, so only ASCII
        /// text yields the 24 and 8 bytes that the Key and IV setters accept.
        /// </summary>
        public ClaCryptographie(string p_Cle24, string p_Vecteur8)
        {
            if (p_Cle24.Length != 24)
            {
                Interaction.MsgBox("[Internal error] Longueur clé erronée !", MsgBoxStyle.OkOnly);
                return;
            }

            if (p_Vecteur8.Length != 8)
            {
                Interaction.MsgBox("[Internal error] Longueur vecteur erronée !", MsgBoxStyle.OkOnly);
                return;
            }

            _TDES_SP = new TripleDESCryptoServiceProvider();
            _TDES_SP.Key = Encoding.UTF8.GetBytes(p_Cle24);
            _TDES_SP.IV = Encoding.UTF8.GetBytes(p_Vecteur8);
        }

        ~ClaCryptographie()
        {
            _TDES_SP = null;
        }

        /// <summary>
        /// Encrypts the UTF-8 bytes with CBC mode and PKCS7 padding, the SymmetricAlgorithm
        /// defaults, which are not changed here. Padding always adds 1 to 8 bytes: a 5-byte input
        /// gives 8 bytes and 12 Base64 characters, and an 8-byte input gives 16 bytes and 24
        /// characters.
        /// </summary>
        public bool EncrypteChaine(string p_chaine_a_encrypter)
        {
            // Both results are cleared first, so a failed call leaves nothing from an earlier call
            // readable.
            _chaine_decryptee = "";
            _chaine_encryptee = "";
            try
            {
                ICryptoTransform ct = _TDES_SP.CreateEncryptor(_TDES_SP.Key, _TDES_SP.IV);
                MemoryStream ms;
                var byt = Encoding.UTF8.GetBytes(p_chaine_a_encrypter);
                ms = new System.IO.MemoryStream();
                CryptoStream cs = new CryptoStream(ms, ct, CryptoStreamMode.Write);
                cs.Write(byt, 0, byt.Length);
                // FlushFinalBlock writes the padded last block. ms.ToArray still works after
                // cs.Close has closed ms.
                cs.FlushFinalBlock();
                cs.Close();
                _chaine_encryptee = Convert.ToBase64String(ms.ToArray());
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Reverses EncrypteChaine. Text that is not valid Base64 makes FromBase64String throw, and
        /// a wrong length or padding for this key makes FlushFinalBlock throw; either way the
        /// result is false and _chaine_decryptee stays empty.
        /// </summary>
        public bool DecrypteChaine(string p_chaine_a_decrypter)
        {
            _chaine_decryptee = "";
            _chaine_encryptee = "";
            try
            {
                var ct = _TDES_SP.CreateDecryptor(_TDES_SP.Key, _TDES_SP.IV);
                MemoryStream ms;
                var byt = Convert.FromBase64String(p_chaine_a_decrypter);
                ms = new System.IO.MemoryStream();
                CryptoStream cs = new CryptoStream(ms, ct, CryptoStreamMode.Write);
                cs.Write(byt, 0, byt.Length);
                cs.FlushFinalBlock();
                cs.Close();
                _chaine_decryptee = Encoding.UTF8.GetString(ms.ToArray());
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the Base64 ciphertext, or the input itself when it is null, empty, whitespace or
        /// cannot be encrypted. A failure therefore shows only as the input coming back unchanged.
        /// </summary>
        public string Get_Chaine_Encryptee(string p_chaine_a_encrypter)
        {
            if (string.IsNullOrWhiteSpace(p_chaine_a_encrypter))
            {
                return p_chaine_a_encrypter;

            }

            if (!EncrypteChaine(p_chaine_a_encrypter))
            {
                return p_chaine_a_encrypter;
            }

            return _chaine_encryptee;
        }

        /// <summary>
        /// Same pass-through rule as Get_Chaine_Encryptee. A value that is not Base64 comes back as
        /// it is, so a column holding plain text is left untouched.
        /// </summary>
        public string Get_Chaine_Decryptee(string p_chaine_a_decrypter)
        {
            if (string.IsNullOrWhiteSpace(p_chaine_a_decrypter))
            {
                return p_chaine_a_decrypter;
            }

            if (!DecrypteChaine(p_chaine_a_decrypter))
            { 
                return p_chaine_a_decrypter;
            }
            return _chaine_decryptee;
        }

        /// <summary>
        /// Replaces the column value in place with its encrypted text. A column name absent from
        /// the table leaves the row untouched, and the column must accept a string value.
        /// </summary>
        public void EncrypteDataColumn(ref DataRow p_row, string p_columnName)
        {
            _ErrorMsg = "";
            if (p_row.Table.Columns.Contains(p_columnName))
            {
                p_row[p_columnName] = Get_Chaine_Encryptee(Conversions.ToString(p_row[p_columnName]));
            }
        }

        public void DecrypteDataColumn(ref DataRow p_row, string p_columnName)
        {
            _ErrorMsg = "";
            if (p_row.Table.Columns.Contains(p_columnName))
            {
                p_row[p_columnName] = Get_Chaine_Decryptee(Conversions.ToString(p_row[p_columnName]));
            }
        }

        /// <summary>
        /// Decrypts each entry in place. Entries that fail to decrypt keep their original text.
        /// </summary>
        public void DecrypteListeChaines(ref List<string> p_liste)
        {
            _ErrorMsg = "";
            for (var i = 0; i <= p_liste.Count - 1; i++)
            {
                p_liste[i] = Get_Chaine_Decryptee(p_liste[i]);
            }
        }

        /// <summary>
        /// Encrypts the first element anywhere in the document whose name matches p_ElementName
        /// (XPath //name) and replaces it with an EncryptedData element; no match leaves the
        /// document unchanged. The replaced element no longer matches, so calling again encrypts
        /// the next one.
        /// </summary>
        public void EncrypteXMLElement(ref XmlDocument p_XmlDoc, string p_ElementName)
        {
            byte[] encryptedElementBytes;
            EncryptedXml oEncryptedXml;
            EncryptedData oEncryptedData;

            var xmlElementToEncrypt = (XmlElement)p_XmlDoc.SelectSingleNode("//" + p_ElementName);

            if (xmlElementToEncrypt is not null)
            {
                oEncryptedXml = new EncryptedXml(p_XmlDoc);
                // false as the last argument encrypts the element itself, tags included, and not
                // only its content.
                encryptedElementBytes = oEncryptedXml.EncryptData(xmlElementToEncrypt, _TDES_SP, false);
                // Only the cipher value is stored: no Type and no EncryptionMethod. That is why
                // DecrypteXMLDoc sets both before decrypting.
                oEncryptedData = new EncryptedData();
                oEncryptedData.CipherData = new CipherData();
                oEncryptedData.CipherData.CipherValue = encryptedElementBytes;
                EncryptedXml.ReplaceElement(xmlElementToEncrypt, oEncryptedData, false);
            }
        }

        public void DecrypteXMLDoc(ref XmlDocument p_XmlDoc)
        {
            XmlNodeList encryptedElementList;
            EncryptedData getEncryptedDataObj;
            EncryptedXml oDecryptedXML;
            byte[] decryptEncryptedDataObjBytes;
            encryptedElementList = p_XmlDoc.GetElementsByTagName("EncryptedData");
            // GetElementsByTagName returns a live list. Each ReplaceData removes item 0 from it,
            // so the loop ends once none remain, and an element that fails to decrypt throws out
            // of the loop.
            while (encryptedElementList.Count > 0)
            {
                getEncryptedDataObj = new EncryptedData();
                getEncryptedDataObj.LoadXml((XmlElement)encryptedElementList[0]);
                oDecryptedXML = new EncryptedXml();
                // These two values are set here, not read from the document, to match what
                // EncrypteXMLElement writes: a whole element encrypted with TripleDES.
                getEncryptedDataObj.Type = EncryptedXml.XmlEncElementUrl;
                getEncryptedDataObj.EncryptionMethod = new EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl);
                decryptEncryptedDataObjBytes = oDecryptedXML.DecryptData(getEncryptedDataObj, _TDES_SP);
                oDecryptedXML.ReplaceData((XmlElement)encryptedElementList[0], decryptEncryptedDataObjBytes);
            }
        }

        /// <summary>
        /// Encrypts the whole source stream into the destination, then rewinds both so the caller
        /// can read the result at once. Both streams must be seekable, and the source must fit in
        /// one byte array because Length is cast to int.
        /// </summary>
        public void EncrypteFlux(ref Stream p_Flux_Source, ref Stream p_Flux_Destination)
        {
            ICryptoTransform ct;
            var byt = new byte[0];

            _chaine_decryptee = "";
            _chaine_encryptee = "";
            ct = _TDES_SP.CreateEncryptor(_TDES_SP.Key, _TDES_SP.IV);
            p_Flux_Source.Position = 0L;
            // The CryptoStream is left open because closing it would also close
            // p_Flux_Destination. FlushFinalBlock alone writes the padded last block.
            CryptoStream cs = new CryptoStream(p_Flux_Destination, ct, CryptoStreamMode.Write);
            Array.Resize(ref byt, (int)p_Flux_Source.Length);
            p_Flux_Source.Read(byt, 0, (int)p_Flux_Source.Length);
            cs.Write(byt, 0, byt.Length);
            cs.FlushFinalBlock();
            p_Flux_Source.Position = 0L;
            p_Flux_Destination.Position = 0L;           
        }

        /// <summary>
        /// Mirror of EncrypteFlux using the decryptor. A wrong key or damaged data makes
        /// FlushFinalBlock throw a CryptographicException, which is not caught here.
        /// </summary>
        public void DecrypteFlux(ref Stream p_Flux_Source, ref Stream p_Flux_Destination)
        {
            ICryptoTransform ct;
            var byt = new byte[0];
            _chaine_decryptee = "";
            _chaine_encryptee = "";
            ct = _TDES_SP.CreateDecryptor(_TDES_SP.Key, _TDES_SP.IV);
            p_Flux_Source.Position = 0L;
            CryptoStream cs = new CryptoStream(p_Flux_Destination, ct, CryptoStreamMode.Write);
            Array.Resize(ref byt, (int)p_Flux_Source.Length);
            p_Flux_Source.Read(byt, 0, (int)p_Flux_Source.Length);
            cs.Write(byt, 0, byt.Length);
            cs.FlushFinalBlock();
            p_Flux_Source.Position = 0L;
            p_Flux_Destination.Position = 0L;
        }

        public string ErrorMsg
        {
            get { return _ErrorMsg; }
        }

        public string ChaineEncryptee
        {
            get { return _chaine_encryptee; }
        }

        public string ChaineDecryptee
        {
            get { return _chaine_decryptee; }
        }

        /// <summary>
        /// Lets callers use the same key and IV elsewhere. It is null when the constructor's checks
        /// failed.
        /// </summary>
        public TripleDESCryptoServiceProvider TDES_SP
        {
            get { return _TDES_SP; }
        }
    }
}
