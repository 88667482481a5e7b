using System.Xml.Serialization;
using System.Collections;

namespace AldeVex.CEv2.Parametrizaciones
{
    [XmlInclude(typeof(ParametrosEstampadoTextoLiteral))]
    /// <summary>
    /// Clase que contiene el conjunto de literales a insertar en del PDF.
    /// </summary>
    public class ParametrosEstampadoTexto
    {
        #region Atributtes

        /// <summary>
        /// Untyped list, so it accepts any object. Serialization is set up only for literal items.
        /// </summary>
        private ArrayList _literales = new ArrayList();
        /// <summary>
        /// Each element is written as a Literal element of type ParametrosEstampadoTextoLiteral.
        /// </summary>
        [XmlArrayItem(typeof(ParametrosEstampadoTextoLiteral), ElementName = "Literal")]
        public ArrayList Literales
        {
            get { return _literales; }
            // The setter replaces the list and accepts null.
            set { _literales = value; }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Inicializa la clase con una instancia vacía.
        /// </summary>
        public ParametrosEstampadoTexto() { }

        /// <summary>
        /// Inicializa la clase con el conjunto de literales a insertar en el PDF.
        /// </summary>
        /// <param name="literales">Conjunto de literales.</param>
        public ParametrosEstampadoTexto(ArrayList literales)
        {
            // The list passed in is kept by reference, not copied, so later changes by the caller
            // show up here.
            this.Literales = literales;
        }

        #endregion
    }
}
