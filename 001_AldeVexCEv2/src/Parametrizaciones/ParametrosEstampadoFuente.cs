using System.Collections;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Clase que permite instanciar los datos básicos de la fuente el estampado sobre un documento PDF.
    /// </summary>
    public class ParametrosEstampadoFuente
    {
        #region Miembros generales
        /// <summary>
        /// Hashtable returns null for a missing key, so unlike the document metadata, reading an
        /// unset property gives null rather than throwing.
        /// </summary>
        private Hashtable _data = new Hashtable();
        /// <summary>
        /// Returns the live table, so callers can see which keys have been set.
        /// </summary>
        internal Hashtable Data
        {
            get { return _data; }
        }
        /// <summary>
        /// Tamaño de fuente.
        /// </summary>
        public string Size
        {
            get { return (string)_data["Size"]; }
            // The indexer replaces any value already stored, so each property can be set again.
            set { _data["Size"] = value; }
        }
        /// <summary>
        /// Guarda el nombre de la fuente a utilizar.
        /// </summary>
        public string RutaFuente
        {
            get { return (string)_data["RutaFuente"]; }
            set { _data["RutaFuente"] = value; }
        }
        /// <summary>
        /// Guarda el nombre de la fuente a utilizar si es en Negrita Demi.
        /// </summary>
        public string RutaFuenteDemi
        {
            get { return (string)_data["RutaFuenteDemi"]; }
            set { _data["RutaFuenteDemi"] = value; }
        }
        /// <summary>
        /// Guarda el nombre de la fuente a utilizar si es en Negrita Med.
        /// </summary>
        public string RutaFuenteMed
        {
            get { return (string)_data["RutaFuenteMed"]; }
            set { _data["RutaFuenteMed"] = value; }
        }
        /// <summary>
        /// Guarda el nombre de la fuente a utilizar si es en Negrita Book.
        /// </summary>
        public string RutaFuenteBook
        {
            get { return (string)_data["RutaFuenteBook"]; }
            set { _data["RutaFuenteBook"] = value; }
        }
        /// <summary>
        /// Codificación de la fuente que usaremos para el texto. Si está vacío se coge la codificación del sistema.
        /// </summary>
        public string Codificacion
        {
            get { return (string)_data["Codificacion"]; }
            // An empty value is stored as given. The default described above is left to the code
            // that reads it.
            set { _data["Codificacion"] = value; }
        }
        /// <summary>
        /// Valor que establece si se embebe la fuente en el PDF. Tiene que tener el valor "true" o "false"
        /// </summary>
        public string Embebida
        {
            // Kept as text, so any value other than "true" or "false" is stored without checking.
            get { return (string)_data["Embebida"]; }
            set { _data["Embebida"] = value; }
        }
        #endregion Miembros
        #region Constructor

        /// <summary>
        /// Inicializa la clase con los datos vacíos.
        /// </summary>
        public ParametrosEstampadoFuente()
        {

        }
        /// <summary>
        /// Inicializa todos los datos a utilizar en la fuente.
        /// </summary>
        public ParametrosEstampadoFuente(string size, string rutaFuente, string rutaFuenteDemi,string rutaFuenteMed,string RutaFuenteBook,string codificacion, string embebida)
        {
            // All seven keys are added, including empty or null values.
            this.Size = size;
            this.RutaFuente = rutaFuente;
            this.RutaFuenteDemi = rutaFuenteDemi;
            this.RutaFuenteMed = rutaFuenteMed;
            // The parameter name differs in case from the others but is assigned the same way.
            this.RutaFuenteBook = RutaFuenteBook;
            this.Codificacion = codificacion;
            this.Embebida = embebida;
        }

        #endregion
    }
}
