using System.Collections;
using System.Xml.Serialization;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Parámetros de la protección: contraseña de usuario y permisos, guardados por el nombre del
    /// enumerado PermisosProteccion.
    /// </summary>
    public class ParametrosProtegido
    {
        public string UserPassword { get; set; }

        [XmlArrayItem(typeof(string), ElementName = "Permiso")]
        public ArrayList Permisos { get; set; }

        public ParametrosProtegido()
        {
            this.Permisos = new ArrayList();
        }

        public ParametrosProtegido(string userPassword, ArrayList permisos)
        {
            this.UserPassword = userPassword;
            this.Permisos = permisos;
        }
    }
}
