using System.Xml.Serialization;
using iTextSharp.text;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Un literal de texto del sello: identificador, texto, coordenadas y nombre de color, todo como texto.
    /// </summary>
    public class ParametrosEstampadoTextoLiteral
    {
        public string Identificador { get; set; }
        public string Negrita { get; set; }
        public string Texto { get; set; }
        public string X { get; set; }
        public string Y { get; set; }
        /// <summary>
        /// Nombre de un color conocido de System.Drawing, por ejemplo "Blue".
        /// </summary>
        public string Color { get; set; }

        /// <summary>
        /// El color del literal para iTextSharp.
        /// </summary>
        [XmlIgnore]
        public BaseColor iColor
        {
            get { return new BaseColor(System.Drawing.Color.FromName(this.Color)); }
        }

        public ParametrosEstampadoTextoLiteral() { }

        public ParametrosEstampadoTextoLiteral(string identificador, string negrita, string texto, string x, string y, string color)
        {
            this.Identificador = identificador;
            this.Negrita = negrita;
            this.Texto = texto;
            this.X = x;
            this.Y = y;
            this.Color = color;
        }
    }
}
