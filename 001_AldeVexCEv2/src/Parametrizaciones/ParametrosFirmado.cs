namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Parámetros de la firma: algoritmo de resumen y datos legales (razón, contacto y localización).
    /// </summary>
    public class ParametrosFirmado
    {
        /// <summary>
        /// Nombre del algoritmo de resumen, por ejemplo "SHA1"; se traduce a OID con CryptoConfig.
        /// </summary>
        public string Algoritmo { get; set; }
        public string Razon { get; set; }
        public string Contacto { get; set; }
        public string Localizacion { get; set; }

        public ParametrosFirmado() { }

        public ParametrosFirmado(string algoritmo, string razon, string contacto, string localizacion)
        {
            this.Algoritmo = algoritmo;
            this.Razon = razon;
            this.Contacto = contacto;
            this.Localizacion = localizacion;
        }
    }
}
