/*
 * Holds the stamp settings for XmlSerializer, with every value kept as text. Each property reads
 * and writes its own entry in one Hashtable, keyed by the property's name. Organizacion and
 * Posicion hold enum names that Utils.StringToEnumerate can turn into values.
 */
using System.Collections;
using System.Xml.Serialization;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Datos del sello: tamaño, ángulo, posición, desplazamiento para A3, organización, tipos de sello y logos.
    /// </summary>
    [XmlInclude(typeof(ParametrosEstampadoTipoSello))]
    public class ParametrosEstampadoSello
    {
        /// <summary>
        /// Indexing a Hashtable with an absent key returns null, so every property not yet set
        /// reads as null instead of throwing. A getter and setter whose key strings differ would
        /// lose their value.
        /// </summary>
        private Hashtable _data = new Hashtable();

        public string Ancho
        {
            get { return (string)_data["Ancho"]; }
            set { _data["Ancho"] = value; }
        }
        public string Alto
        {
            get { return (string)_data["Alto"]; }
            set { _data["Alto"] = value; }
        }
        /// <summary>
        /// Ángulo en radianes.
        /// </summary>
        public string Angulo
        {
            get { return (string)_data["Angulo"]; }
            set { _data["Angulo"] = value; }
        }
        public string X
        {
            get { return (string)_data["X"]; }
            set { _data["X"] = value; }
        }
        public string Y
        {
            get { return (string)_data["Y"]; }
            set { _data["Y"] = value; }
        }
        public string DesplazamientoX
        {
            get { return (string)_data["DesplazamientoX"]; }
            set { _data["DesplazamientoX"] = value; }
        }
        public string DesplazamientoY
        {
            get { return (string)_data["DesplazamientoY"]; }
            set { _data["DesplazamientoY"] = value; }
        }
        /// <summary>
        /// Nombre de un valor de SelloOrganizacion.
        /// </summary>
        public string Organizacion
        {
            get { return (string)_data["Organizacion"]; }
            set { _data["Organizacion"] = value; }
        }
        /// <summary>
        /// Nombre de un valor de SelloPosicion.
        /// </summary>
        public string Posicion
        {
            get { return (string)_data["Posicion"]; }
            set { _data["Posicion"] = value; }
        }
        /// <summary>
        /// Each list element is written as a TipoSello element, and together with the XmlInclude on
        /// the class this lets the serializer read the untyped ArrayList back as
        /// ParametrosEstampadoTipoSello items.
        /// </summary>
        [XmlArrayItem(typeof(ParametrosEstampadoTipoSello), ElementName = "TipoSello")]
        public ArrayList TiposSellos
        {
            // There is no default list here, so TiposSellos is null until it is set or
            // deserialized.
            get { return (ArrayList)_data["TiposSellos"]; }
            set { _data["TiposSellos"] = value; }
        }
        public string RutaLogoTortafen
        {
            get { return (string)_data["RutaLogoTortafen"]; }
            set { _data["RutaLogoTortafen"] = value; }
        }
        public string RutaLogoAenor
        {
            get { return (string)_data["RutaLogoAenor"]; }
            set { _data["RutaLogoAenor"] = value; }
        }

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor to create the object before
        /// filling in the properties.
        /// </summary>
        public ParametrosEstampadoSello() { }

        public ParametrosEstampadoSello(string ancho, string alto, string angulo, string x, string y, string desplazamientoX, string desplazamientoY,
            string organizacion, string posicion, ArrayList tiposSellos, string rutaLogoTortafen, string rutaLogoAenor)
        {
            // Assigning through the properties keeps all values in _data under the same keys the
            // getters read.
            this.Ancho = ancho;
            this.Alto = alto;
            this.Angulo = angulo;
            this.X = x;
            this.Y = y;
            this.DesplazamientoX = desplazamientoX;
            this.DesplazamientoY = desplazamientoY;
            this.Organizacion = organizacion;
            this.Posicion = posicion;
            this.TiposSellos = tiposSellos;
            this.RutaLogoTortafen = rutaLogoTortafen;
            this.RutaLogoAenor = rutaLogoAenor;
        }
    }
}
