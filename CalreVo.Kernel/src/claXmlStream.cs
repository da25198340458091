/*
 * Converts objects to and from XML text with XmlSerializer, keeping the last object and string
 * handled in the Object and String properties. Serialiser produces a document through a UTF-8
 * memory stream. Serialiser_brut produces text without the XML declaration or namespace
 * attributes. Deserialiser rebuilds an object of a given type, and ToText returns String indented
 * for display.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Xml.Serialization;

namespace CalreVo.Kernel
{
    public class claXmlStream
    {
        private string _String = "";
        private object _Object = null;

        public string String
        {
            get { return _String; }
            set { _String = value; }
        }

        public object Object
        {
            get { return _Object; }
            set { _Object = value; }
        }

        public string Serialiser(object p_object)
        {
            MemoryStream memStream = new MemoryStream();
            _Object = p_object;
            _String = "";

            // UTF8Encoding(false) writes no byte order mark, so the string decoded below does not
            // start with an invisible BOM character.
            XmlTextWriter oXmlTextWriter = new XmlTextWriter(memStream, new UTF8Encoding(false));
            XmlSerializer oXmlSerializer = new XmlSerializer(p_object.GetType());
            oXmlSerializer.Serialize(oXmlTextWriter, p_object);

            memStream = (MemoryStream)oXmlTextWriter.BaseStream;
            // The buffered bytes are decoded as UTF-8 to match the writer's encoding.
            _String = f_UTF8ByteArray_To_String(memStream.ToArray());
            oXmlTextWriter.Close();
            return _String;

        }

        public string Serialiser_brut(object p_object)
        {
            XmlWriterSettings oXmlWriterSettings = null;
            XmlSerializerNamespaces oXmlSerializerNamespaces = null; 
            XmlWriter oXmlWriter = null;
            StringBuilder strBuilder = new StringBuilder();

            _Object = p_object;
            _String = "";

            try
            {
                oXmlWriterSettings = new XmlWriterSettings();
                oXmlWriterSettings.OmitXmlDeclaration = true;                   // Omettre la déclaration XML
                oXmlWriterSettings.Encoding = Encoding.UTF8;                    // Définir l'encodage UTF-8
                oXmlSerializerNamespaces = new XmlSerializerNamespaces();
                // Mapping the empty prefix to the empty namespace stops the serializer from adding
                // the xsi and xsd namespace declarations to the root element.
                oXmlSerializerNamespaces.Add("", "");                           // Créer un espace de noms XML vide

                oXmlWriter = XmlWriter.Create(strBuilder, oXmlWriterSettings);   // Création d'un XmlWriter qui écrit dans le StringBuilder

                // Sérialiser l'objet
                XmlSerializer oXmlSerializer = new XmlSerializer(p_object.GetType());
                oXmlSerializer.Serialize(oXmlWriter, p_object, oXmlSerializerNamespaces);
                
                oXmlWriter.Flush();
                _String = strBuilder.ToString(); 

            }
            catch (Exception e)
            {
                // On failure, the error is only written to the console, and the empty string set
                // above is returned.
                Console.WriteLine(e.ToString());
            }
            finally
            {
                oXmlWriter?.Close();                                            // S'assurer que XmlWriter est fermé
            }

            return _String;
        }


        /// <summary>
        /// p_object must be non-null: only its runtime type is used to choose the serializer, and
        /// it is then replaced by the new instance read from p_string.
        /// </summary>
        public void Deserialiser(string p_string, ref object p_object)
        {
            _Object = null ; 
            _String = p_string ;
            MemoryStream memStream = new MemoryStream(f_String_To_UTF8ByteArray(p_string));
            XmlSerializer oXmlSerializer = new XmlSerializer(p_object.GetType());
            p_object = oXmlSerializer.Deserialize(memStream); 
            _Object = p_object ; 
        }
        

        /// <summary>
        /// Returns "" when String is null or empty. Otherwise XDocument reformats it with
        /// indentation, and text that does not parse as XML is returned unchanged.
        /// </summary>
        public string ToText()
        {
            string l_ContenuXml;

            if (String.IsNullOrEmpty(_String))
            {
                l_ContenuXml = "";
            }
            else
            {
                try
                {
                    l_ContenuXml = System.Xml.Linq.XDocument.Parse(_String).ToString();
                }
                catch (Exception)
                {

                    l_ContenuXml = _String;
                }
            }

            return l_ContenuXml;
        }


        private string f_UTF8ByteArray_To_String(byte[] characters)
        {
            UTF8Encoding encoding = new UTF8Encoding();
            return encoding.GetString(characters);
        }

        private byte[] f_String_To_UTF8ByteArray(string pXmlString)
        {
            UTF8Encoding encoding = new UTF8Encoding();
            return encoding.GetBytes(pXmlString);
        }

    }
}
