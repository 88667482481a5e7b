/*
 * Describes one certification authority entry. ClaveCN is the key that CE2Config compares against
 * the requested authority, and the matching entry supplies ClaveCNRoot to GetCaRoot and UrlOcsp to
 * CertificadoUrlOSCP.
 */
using System.Xml.Serialization;
using AldeVex.CEv2.Trazados;

namespace AldeVex.CEv2.Parametrizaciones
{
    [XmlInclude(typeof(ParametrosCertificadoOCSP))]
    public class ParametrosCertificadoOCSP
    {
        private string _ca;
        private string _caRoot;
        private string _urlOcsp;

        public string ClaveCN
        {
            get { return _ca; }
            set { _ca = value; }
        }

        public string ClaveCNRoot
        {
            get { return _caRoot; }
            set { _caRoot = value; }
        }

        public string UrlOcsp
        {
            get { return _urlOcsp; }
            set { _urlOcsp = value; }
        }

        /// <summary>
        /// Used by XmlSerializer, which creates the object first and then sets each property from
        /// the XML; any property missing from the XML stays null.
        /// </summary>
        public ParametrosCertificadoOCSP()
        {
            
        }

        public ParametrosCertificadoOCSP(string ca, string caRoot, string urlOcsp)
        {
            this.ClaveCN = ca;
            this.ClaveCNRoot = caRoot;
            this.UrlOcsp = urlOcsp;
        }
    }
}
