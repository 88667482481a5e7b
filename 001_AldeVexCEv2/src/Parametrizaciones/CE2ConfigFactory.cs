using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using AldeVex.CEv2.Trazados;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Reads a CE2Config from XML and writes it back with XmlSerializer. The fields and properties
    /// must stay public and have parameterless constructors.
    /// </summary>
    public static class CE2ConfigFactory
    {
        /// <summary>
        /// Deserializamos un fichero XML con la configuración. El objetivo de este método es convertir un fichero XML en un CE2Config.
        /// </summary>
        /// <param name="sRutaFicheroXml"></param>
        /// <returns></returns>
        public static CE2Config Deserializar(string sRutaFicheroXml)
        {
            Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // Building an XmlSerializer generates a serialization assembly, so it costs time
                // on every call.
                XmlSerializer serializer = new XmlSerializer(typeof(CE2Config));

                XmlReaderSettings settings = new XmlReaderSettings();
                // Reject any DTD and resolve no external resources, so the XML cannot pull in
                // outside files or expand entities.
                settings.DtdProcessing = DtdProcessing.Prohibit;
                settings.XmlResolver = null;

                // The file is opened with a StreamReader, which detects the encoding from a
                // byte-order mark and otherwise uses UTF-8.
                using (StreamReader reader = new StreamReader(sRutaFicheroXml))
                using (XmlReader xmlReader = XmlReader.Create(reader, settings))
                {
                    CE2Config _cE2Config = (CE2Config)serializer.Deserialize(xmlReader);
                    return _cE2Config;
                }
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Serializamos un CE2Config. El objeto de este método es obtener un documento XML desde un objeto CE2Config en memoria.
        /// </summary>
        /// <param name="oCE2Config"></param>
        /// <param name="sRutaFicheroXml"></param>
        public static void Serializar(CE2Config oCE2Config, string sRutaFicheroXml)
        {
            Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(CE2Config));

                // The output name is the given path plus ".Serializado.xml", so the source file is
                // never overwritten. An existing file with that name is replaced.
                using (StreamWriter writer = new StreamWriter(sRutaFicheroXml + ".Serializado.xml"))
                {
                    serializer.Serialize(writer, oCE2Config);
                }
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
