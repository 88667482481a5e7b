using System.Xml.Serialization;

namespace AldeVex.CEv2.Parametrizaciones
{
    [XmlInclude(typeof(ParametrosEstampadoSello))]
    [XmlInclude(typeof(ParametrosEstampadoFuente))]
    [XmlInclude(typeof(ParametrosEstampadoTexto))]
    /// <summary>
    /// Clase que contiene los parámetro para realizar un estampado.
    /// </summary>
    public class ParametrosEstampado
    {
        #region Atributos
        /// <summary>
        /// Public fields, so XmlSerializer writes them as elements alongside the two properties
        /// below.
        /// </summary>
        public ParametrosEstampadoSello sello;
        public ParametrosEstampadoFuente fuente;
        public ParametrosEstampadoTexto texto;
        /// <summary>
        /// The page size is kept as text, and callers parse it.
        /// </summary>
        private string anchoa4;
        private string altoa4;

        /// <summary>
        /// Propiedad que permite obtener o mofificar el ancho de la página A4 que se utiliza
        /// para demostrar la conversión con los tamaños reales del PDF.
        /// </summary>
        public string AnchoA4
        {
            get { return anchoa4; }
            set { anchoa4 = value; }
        }

        /// <summary>
        /// Propiedad que permite obtener o mofificar el alto de la página A4 que se utiliza
        /// para demostrar la conversión con los tamaños reales del PDF.
        /// </summary>
        public string AltoA4
        {
            get { return altoa4; }
            set { altoa4 = value; }
        }

        #endregion

        #region Constructores

        /// <summary>
        /// Inicializa los atributos.
        /// </summary>
        public ParametrosEstampado()
        {
            sello = new ParametrosEstampadoSello();
            fuente = new ParametrosEstampadoFuente();
            texto = new ParametrosEstampadoTexto();
            // Empty strings rather than null, so a default instance serializes with empty
            // elements.
            anchoa4 = "";
            altoa4 = "";
        }

        /// <summary>
        /// Inicializa los atributos con datos de ejemplo.
        /// </summary>
        /// <param name="bRellenarDatosDummy">Si es True inicializa la clase con datos de ejemplo.</param>
        public ParametrosEstampado(bool bRellenarDatosDummy)
        {
            // The sample values use a comma as the decimal separator, so parsing them depends on a
            // culture that reads the comma that way.
            this.anchoa4 = "595,0";
            this.altoa4 = "842,0";

            // An untyped ArrayList of seal types, matched with the list argument of the seal
            // constructor.
            System.Collections.ArrayList tsellos = new System.Collections.ArrayList();
            tsellos.Add(new ParametrosEstampadoTipoSello("1", "C:\\SelloVisado.jpg"));
            tsellos.Add(new ParametrosEstampadoTipoSello("2", "C:\\SelloDenegado.jpg"));
            tsellos.Add(new ParametrosEstampadoTipoSello("3", "C:\\SelloTrasparente.gif"));

            System.Collections.ArrayList literalestextos = new System.Collections.ArrayList();
            // Each line is given its number, a flag, the text, two coordinates and a colour name,
            // all as strings.
            literalestextos.Add(new ParametrosEstampadoTextoLiteral("1", "False", "Expediente:  ", "38", "100", "Blue"));
            literalestextos.Add(new ParametrosEstampadoTextoLiteral("2", "False", "Sellado el:    ", "38", "90", "Blue"));

            // Because the seal, font and text constructors assign through setters, these sample
            // instances can't be reassigned key by key afterwards.
            sello = new ParametrosEstampadoSello("283", "197", "0,209439516", "35", "45", "20", "20", "Encima", "AbajoDerecha", tsellos, "", "");
            // Empty paths are stored as empty strings, not left out, so their keys exist and can't
            // be set again.
            fuente = new ParametrosEstampadoFuente("10", "", "C:\\windows\\fonts\\Avant Garde Demi BT.ttf", "", "", "CP1252", "false");
            texto = new ParametrosEstampadoTexto(literalestextos);
        }

        #endregion
    }
}
