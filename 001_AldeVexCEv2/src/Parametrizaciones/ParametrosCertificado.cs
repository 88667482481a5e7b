/*
 * Holds the list of certification authority entries that CE2Config searches by ClaveCN.
 * XmlSerializer reads and writes this list as Entidad elements, each of type
 * ParametrosCertificadoOCSP.
 */
using System.Collections;
using System.Xml.Serialization;
using AldeVex.CEv2.Trazados;

namespace AldeVex.CEv2.Parametrizaciones
{
    [XmlInclude(typeof(ParametrosEstampadoSello))]
    public class ParametrosCertificado
    {
        private ArrayList entidades;

        [XmlArrayItem("Entidad", typeof(ParametrosCertificadoOCSP))]
        public ArrayList Entidades
        {
            get { return this.entidades; }
            set { this.entidades = value; }
        }

        /// <summary>
        /// XmlSerializer needs a parameterless constructor; Entidades stays null until it is set.
        /// </summary>
        public ParametrosCertificado()
        {

        }

        public ParametrosCertificado(ArrayList entidades)
        {
            this.entidades = entidades;
        }

        public ParametrosCertificado(bool bRellenarDatosDummy)
        {

        }
    }
}
