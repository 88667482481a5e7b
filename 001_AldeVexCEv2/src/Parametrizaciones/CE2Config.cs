using System;
using System.Collections.Generic;
using AldeVex.CEv2.Trazados;
using AldeVex.CEv2.Properties;
using AldeVex.CEv2.Misc;
using System.Collections;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// WS configuración CE2
    /// </summary>
    public class CE2Config
    {
        /// <summary>
        /// Parametros de las propiedades (metadatos) de un doucmento
        /// </summary>
        public ParametrosDocumento documento;

        /// <summary>
        /// Parametros de las propiedades del estampado
        /// </summary>
        public ParametrosEstampado estampado;

        /// <summary>
        /// Parametros de las propiedades de la firma
        /// </summary>
        public ParametrosFirmado firmado;

        /// <summary>
        /// Parametros de las propiedades del protegido
        /// </summary>
        public ParametrosProtegido protegido;

        /// <summary>
        /// Parametros de las propiedades del certificado
        /// </summary>
        public ParametrosCertificado certificado;

        /// <summary>
        /// Crea una nueva configuración en blanco. De esta forma le damos la posibilidad al cliente de rellenar él solito la configuración.
        /// </summary>
        public CE2Config()
        {
            // Every section is created empty so callers can set fields without null checks on the
            // sections.
            this.documento = new ParametrosDocumento();
            this.estampado = new ParametrosEstampado();
            this.firmado = new ParametrosFirmado();
            this.protegido = new ParametrosProtegido();
            this.certificado = new ParametrosCertificado();
        }

        /// <summary>
        /// Crea una nueva configuración rellenando las propiedades con valores por defecto.
        /// </summary>
        /// <param name="bRellenarDatosDummy"></param>
        public CE2Config(bool bRellenarDatosDummy)
        {

            // Rellenamos los permisos de protección
            ArrayList alPermisos = new ArrayList();
            // The permissions are kept as strings, by enum name, and only become enum values in
            // ProtegidoPermisos.
            alPermisos.Add("AllowPrinting");
            alPermisos.Add("AllowAssembly");

            // Rellenamos los datos predeterminados para la configuración.
            this.documento = new ParametrosDocumento("Nombre Apellidos", "Documento", "Asunto", "Keya", "Productor", "Creador");
            this.estampado = new ParametrosEstampado(true);
            this.firmado = new ParametrosFirmado("SHA1", "Razon", "Contacto", "Localizacion");
            // The user password is an empty string, not null.
            this.protegido = new ParametrosProtegido(String.Empty, alPermisos);
            // bRellenarDatosDummy is used only for the certificate section; the rest is always
            // filled with the fixed values above.
            this.certificado = new ParametrosCertificado(bRellenarDatosDummy);
        }

        /// <summary>
        /// Parametrización del documento, autor
        /// </summary>
        internal string DocumentoAutor
        {
            get
            {
                return this.documento.Author;
            }
        }

        /// <summary>
        /// Parametrización del documento, título del documento
        /// </summary>
        internal string DocumentoTitulo
        {
            get
            {
                return this.documento.Title;
            }
        }

        /// <summary>
        /// Parametrización del documento, palabras clave
        /// </summary>
        internal string DocumentoKeywords
        {
            get
            {
                return this.documento.Keywords;
            }
        }

        /// <summary>
        /// Parametrización del documento, productor
        /// </summary>
        internal string DocumentoProductor
        {
            get
            {
                return this.documento.Producer;
            }
        }

        /// <summary>
        /// Parametrización del documento, creador
        /// </summary>
        internal string DocumentoCreador
        {
            get
            {
                return this.documento.Creator;
            }
        }

        /// <summary>
        /// Devuelve los metadatos que deben de ir embebidos dentro del documento
        /// </summary>
        /// <returns></returns>
        internal System.util.INullValueDictionary<string, string> getMetaData()
        {
            return new System.util.NullValueDictionary<string, string>(this.documento.Data);
        }

        /// <summary>
        /// Devuelve los metadatos que deben de ir embebidos dentro del documento, pero en este caso lo devuelve en un Array de bytes
        /// </summary>
        /// <returns></returns>
        internal byte[] getStreamedMetaData()
        {
            return this.documento.GetStreamedMetaData();
        }

        /// <summary>
        /// Devuelve el valor del ancho que ha de de tener el sello que vamos a estamapar.
        /// </summary>
        internal int EstampadoSelloAncho
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // Convert.ToInt32 on a string turns null into 0 and throws on text that is not
                    // a whole number, for example "12.5".
                    return Convert.ToInt32(this.estampado.sello.Ancho);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    // A new exception with the resource message is thrown; the original is kept
                    // only in the trace.
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_INT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve el valor del alto que ha de de tener el sello que vamos a estamapar.
        /// </summary>
        internal int EstampadoSelloAlto
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return Convert.ToInt32(this.estampado.sello.Alto);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_INT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve el valor del ángulo que queremos que tenga el sello cuando lo estampemos en el documento que el cliente nos ha entregado
        /// </summary>
        internal float EstampadoSelloAngulo
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // float.Parse uses the current thread culture, so "1.5" and "1,5" read
                    // differently depending on the regional settings.
                    return float.Parse(this.estampado.sello.Angulo);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_FLOAT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve la coordenada X por donde queremos estampar el sello
        /// </summary>
        internal float EstampadoSelloX
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // This uses the same parsing rules as the angle: the culture matters, and a
                    // null value throws and is reported as a float error.
                    return float.Parse(this.estampado.sello.X);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_FLOAT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve la coordenada Y por donde queremos estampar el sello
        /// </summary>
        internal float EstampadoSelloY
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return float.Parse(this.estampado.sello.Y);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_FLOAT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve el alto como desplazamiento en Y, por donde queremos empezar a escribir en texto que vamos a estampar
        /// </summary>
        internal float EstampadoSelloDesplazamientoY
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return float.Parse(this.estampado.sello.DesplazamientoY);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_FLOAT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve el ancho como desplazamiento en X por donde queremos empezar a escribir en texto que vamos a estampar
        /// </summary>
        internal float EstampadoSelloDesplazamientoX
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return float.Parse(this.estampado.sello.DesplazamientoX);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_FLOAT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Establecer la posición que tendrá el sello en el documento. Esta configuración también está ligada al tipo de hoja, estableciendo en función de ella la posición del sello
        /// </summary>
        internal SelloPosicion EstampadoSelloPosicion
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // A name that does not map to a SelloPosicion value ends up here with the
                    // generic enum error.
                    return (SelloPosicion)Utils.StringToEnumerate(this.estampado.sello.Posicion, TiposEnumeradosCE2.SelloPosicion);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Devuelve un enumerado representando a la organización que generó el sello
        /// </summary>
        internal SelloOrganizacion EstampadoSelloOrganizacion
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return (SelloOrganizacion)Utils.StringToEnumerate(this.estampado.sello.Organizacion, TiposEnumeradosCE2.SelloOrganizacion);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Recupera la ruta donde está la imagen del sello de TORTAFEN que vamos a usar
        /// </summary>
        internal string EstampadoSelloRutaLogoTortafen
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // A plain field read, so the catch here can only come from a null estampado or
                    // sello, and it still reports an enum error message.
                    return this.estampado.sello.RutaLogoTortafen;
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Recupera la ruta donde está la imagen del sello de Aenor que vamos a usar
        /// </summary>
        internal string EstampadoSelloRutaLogoAenor
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return this.estampado.sello.RutaLogoAenor;
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Recupera un ArrayList con su tipo de sello e identificador
        /// </summary>
        internal ArrayList EstampadoSelloTiposSellos
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    return this.estampado.sello.TiposSellos;
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Obtiene la ruta donde está almacenado el sello que queremos recuperar
        /// </summary>
        /// <param name="iIdentificador"></param>
        /// <returns></returns>
        internal string EstampadoSelloTipoSello(int iIdentificador)
        {
            Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                
                // The identifier is compared as text, so "07" in the file does not match 7.
                foreach (ParametrosEstampadoTipoSello objPES in this.estampado.sello.TiposSellos)
                {
                    // The first match wins if an identifier is repeated.
                    if (objPES.Identificador == iIdentificador.ToString())
                    {
                        return objPES.Ruta;
                    }
                }

                // Aquí no tiene sentido subir el error porque los sellos se inicializan en tiempo de ejecución.
                return null;
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw new Exception(Resources.ERROR_STAMP_NOT_FOUND);
            }
            finally
            {
                Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Devuelve el tamaño de la fuente con la que vamos a escribir en el documento
        /// </summary>
        internal int EstampadoFuenteSize
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // The same integer rules as the width apply: null gives 0 and decimals throw.
                    return Convert.ToInt32(this.estampado.fuente.Size);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_INT);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Obtenemos la ruta en la que está la fuente con la que queremos estampar el sello
        /// </summary>
        internal string EstampadoFuenteRutaFuente
        {
            get
            {
                return this.estampado.fuente.RutaFuente;
            }
        }

        /// <summary>
        /// Obtenemos la ruta en la que está la fuente Demi con la que queremos estampar el sello
        /// </summary>
        internal string EstampadoFuenteRutaFuenteDemi
        {
            get
            {
                return this.estampado.fuente.RutaFuenteDemi;
            }
        }

        /// <summary>
        /// Obtenemos la ruta en la que está la fuente Med con la que queremos estampar el sello
        /// </summary>
        internal string EstampadoFuenteRutaFuenteMed
        {
            get
            {
                return this.estampado.fuente.RutaFuenteMed;
            }
        }

        /// <summary>
        /// Obtenemos la ruta en la que está la fuente Book con la que queremos estampar el sello
        /// </summary>
        internal string EstampadoFuenteRutaFuenteBook
        {
            get
            {
                return this.estampado.fuente.RutaFuenteBook;
            }
        }

        /// <summary>
        /// Obtenemos la codificación que tiene la fuente
        /// </summary>
        internal string EstampadoFuenteCodificacion
        {
            get
            {
                return this.estampado.fuente.Codificacion;
            }
        }

        /// <summary>
        /// Recuperamos el ancho que tiene una página A4 cuando son KFormatos
        /// </summary>
        internal float EstampadoAnchoA4
        {
            get
            {
                // This has no try or trace, so a parse error or a null reaches the caller as the
                // raw .NET exception. Parsing uses the current culture.
                return float.Parse(this.estampado.AnchoA4);
            }
        }

        /// <summary>
        /// Recuperamos el alto que tiene una página A4 cuando son KFormatos
        /// </summary>
        internal float EstampadoAltoA4
        {
            get
            {
                return float.Parse(this.estampado.AltoA4);
            }
        }

        /// <summary>
        /// Devuelve un valor booleano, indicándonos cuando tenemos que embeber la fuente dentro del Stamper.
        /// </summary>
        internal bool EstampadoFuenteEmbebida
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // bool.Parse only accepts "True" or "False", in any case and with surrounding
                    // spaces. Anything else, including null, throws.
                    return bool.Parse(this.estampado.fuente.Embebida);
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_BOOL);
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Obtenemos los puntos anclados a los que queremos líneas que estamos estampando.
        /// </summary>
        internal ArrayList EstampadoTextoLiterales
        {
            get
            {
                return this.estampado.texto.Literales;
            }
        }

        /// <summary>
        /// Obtenemos la localización de la firma. Es un dato legal, por medio de la cual indicamos en que provincia está la empresa que quiere firmar el documento.
        /// </summary>
        internal string FirmaLocalizacion
        {
            get
            {
                return this.firmado.Localizacion;
            }
        }

        /// <summary>
        /// Obtenemos el contacto de la firma. Es un dato legal, por medio de la cual indicamos un número de teléfono para contactar con la empresa que ha firmado el documento.
        /// </summary>
        internal string FirmaContacto
        {
            get
            {
                return this.firmado.Contacto;
            }
        }

        /// <summary>
        /// Obtenemos el algoritmo que se va a usar para generar la firma digital.
        /// </summary>
        internal string FirmaAlgoritmo
        {
            get
            {
                return this.firmado.Algoritmo;
            }
        }

        /// <summary>
        /// Obtenemos la razón de la firma. Es un dato legar por medio del cual indicamos la razón por la que firmamos el documento
        /// </summary>
        internal string FirmaRazon
        {
            get
            {
                return this.firmado.Razon;
            }
        }

        /// <summary>
        /// Recuperamos la contraseña que va requerir el documento para que podamos abrirlo.
        /// </summary>
        internal string ProtegidoUserPassword
        {
            get
            {
                return this.protegido.UserPassword;
            }
        }

        /// <summary>
        /// Devuelve un Array con los permisos que requiere el documento protegido
        /// </summary>
        internal PermisosProteccion[] ProtegidoPermisos
        {
            get
            {
                Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

                try
                {
                    // The array is sized from Count before the loop, so the list must hold only
                    // strings or the foreach cast will throw.
                    PermisosProteccion[] objPP = new PermisosProteccion[this.protegido.Permisos.Count];
                    int iConta = 0;
                   
                    // Convertimos el string que hay dentro del ArrayList en un enumerado
                    foreach (string objPermisoString in protegido.Permisos)
                    {
                        // The conversion goes through Utils.StringToEnumerate, and this getter
                        // rethrows its error unchanged, unlike the other getters.
                        objPP[iConta++] = (PermisosProteccion)Utils.StringToEnumerate(objPermisoString, TiposEnumeradosCE2.PermisosProteccion);
                    }

                    // An empty list gives an empty array, which Proteger turns into permission
                    // mask 0.
                    return objPP;
                }
                catch (Exception e)
                {
                    Trazar.Error(e);
                    throw e;
                }
                finally
                {
                    Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                }
            }
        }

        /// <summary>
        /// Obtenemos la URL para solicitar a la entidad certificadora, si un certificado está revocado o no.
        /// </summary>
        /// <param name="sEntidadCertificadora">Clave de la entidad certificadora</param>
        /// <returns>URL OCSP</returns>
        internal string CertificadoUrlOSCP(string sEntidadCertificadora)
        {
            Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // This throws if Entidades is null, for example with the empty constructor or a
                // file that has no entity list.
                foreach (ParametrosCertificadoOCSP pco in this.certificado.Entidades)
                {
                    // The key match is exact and case-sensitive, and the first match wins.
                    if (pco.ClaveCN == sEntidadCertificadora)
                    {
                        return pco.UrlOcsp;
                    }
                }

                // Aquí no tiene sentido mostrar un error, porque las entidades de certificación van a generar errores.
                return null;
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                // Any error is reported with the stamp-not-found message.
                throw new Exception(Resources.ERROR_STAMP_NOT_FOUND);
            }
            finally
            {
                Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Recuperamos la entidad de certificación root que necesitamos para poder hacer la comprobación de que el certificado es válido.
        /// </summary>
        /// <param name="sEntidadCertificadora">Clave de la entidad certificadora</param>
        /// <returns>EC Root</returns>
        internal string GetCaRoot(string sEntidadCertificadora)
        {
            Trazar.InicioProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                foreach (ParametrosCertificadoOCSP pco in this.certificado.Entidades)
                {
                    if (pco.ClaveCN == sEntidadCertificadora)
                    {
                        // Returns the root key for the first entity whose ClaveCN matches; the
                        // lookup rules are the same as CertificadoUrlOSCP.
                        return pco.ClaveCNRoot;
                    }
                }

                // Aquí no tiene sentido subir el error, porque si intenta firmar y no lo encuentra, no nos vamos a poder conectar al servidor.
                return null;
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw new Exception(Resources.ERROR_STAMP_NOT_FOUND);
            }
            finally
            {
                Trazar.FinProceso(typeof(CE2Config).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
