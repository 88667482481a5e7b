using System.IO;
using iTextSharp.text.pdf;

namespace AldeVex.CEv2.Misc
{
    /// <summary>
    /// Un documento en la cola de firma: el stamper abierto, el fichero temporal donde escribe y la
    /// ruta de salida que pidió el cliente.
    /// </summary>
    internal class ElementoEncolado
    {
        private PdfStamper stamper;
        private FileStream fsTemporal;
        private string rutaTemporal;
        private string rutaSalidaOriginal;

        public ElementoEncolado(PdfStamper oStamper, FileStream fsPdfTemporal, string sRutaTemporal, string sRutaSalidaOriginal)
        {
            this.stamper = oStamper;
            this.fsTemporal = fsPdfTemporal;
            this.rutaTemporal = sRutaTemporal;
            this.rutaSalidaOriginal = sRutaSalidaOriginal;
        }

        public PdfStamper Stamper
        {
            get { return this.stamper; }
        }

        public string RutaTemporal
        {
            get { return this.rutaTemporal; }
        }

        public string RutaSalidaOriginal
        {
            get { return this.rutaSalidaOriginal; }
        }

        /// <summary>
        /// Verdadero cuando el temporal ya está cerrado, es decir, el firmado de este elemento terminó.
        /// </summary>
        public bool DebeBorrarse
        {
            get { return !this.fsTemporal.CanWrite; }
        }

        /// <summary>
        /// Cierra el fichero temporal para liberar su bloqueo.
        /// </summary>
        public void CerrarTemporal()
        {
            this.fsTemporal.Close();
        }
    }
}
