namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Un tipo de sello: su identificador (como texto) y la ruta de su imagen.
    /// </summary>
    public class ParametrosEstampadoTipoSello
    {
        public string Identificador { get; set; }
        public string Ruta { get; set; }

        public ParametrosEstampadoTipoSello() { }

        public ParametrosEstampadoTipoSello(string identificador, string ruta)
        {
            this.Identificador = identificador;
            this.Ruta = ruta;
        }
    }
}
