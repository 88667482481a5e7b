using System;
using System.Collections;

using Org.BouncyCastle.Ocsp;
using Org.BouncyCastle.Asn1.Ocsp;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.X509;
using System.IO;
using System.Configuration;

using AldeVex.CEv2.Misc;
using System.Security.Cryptography.X509Certificates;
using AldeVex.CEv2.Parametrizaciones;
using AldeVex.CEv2.Trazados;
using X509Certificate = System.Security.Cryptography.X509Certificates.X509Certificate;

/// <summary>
/// Negocio de certificación. Clase principal.
/// </summary>
namespace AldeVex.CEv2
{
    /// <summary>
    /// The class derives from MarshalByRefObject, so callers in another application domain work
    /// with this object through a proxy rather than a copy. The cached configuration is therefore
    /// shared by every call that reaches the same instance.
    /// </summary>
    public class CE2 : MarshalByRefObject
    {
        /// <summary>
        /// Null until the Configuracion property first loads it.
        /// </summary>
        private CE2Config oCE2Config = null;
        /// <summary>
        /// This is the appSettings key whose value is the path of the serialized CE2Config file.
        /// </summary>
        private string NOMBRE_KEY = "CE2RutaCE2Config";
        /// <summary>
        /// Constructor
        /// </summary>
        public CE2()
        { }

        /// <summary>
        /// Every operation that needs configuration goes through this property, so loading happens
        /// lazily and at most once per instance.
        /// </summary>
        private CE2Config Configuracion
        {
            get
            {
                // The configuration is read on first use and then cached for the life of this
                // instance. Changing the file after that has no effect until a new CE2 is created.
                // A missing app setting passes null to Deserializar.
                if (this.oCE2Config == null)
                {
                    // If deserialization throws, nothing is cached. The next access tries to read
                    // the file again.
                    oCE2Config = CE2ConfigFactory.Deserializar(ConfigurationManager.AppSettings.Get(NOMBRE_KEY));
                }
                return this.oCE2Config;
            }
        }

        /// <summary>
        /// Método para obtener el hash de un documento PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param> 
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param> 
        /// <param name="oCertificado">Certificado de firma electrónica del documento</param> 
        /// <param name="sOwnerPasswordEntrada">Contraseña del dueño del PDF</param> 
        /// <returns>Hash del documento</returns>
        public byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, string sCVE, DateTime dFechaCVE, int iTipoSellado)
        {
            // Start and end trace records are paired on every path. FinProceso sits in the finally
            // block, so it runs after a return as well as after an exception.
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            // This keeps the caller's output path before BeginTrans can rewrite
            // sRutaDocumentoSalida. FirmaDigital receives both values, so it can tell the final
            // destination from the working file.
            string sSalida = sRutaDocumentoSalida;
            try
            {
                // BeginTrans receives all three paths by reference and may redirect them to
                // working locations. sSalida was copied just before it, so the caller's requested
                // output path is still available afterwards. Nothing is committed here. The
                // transaction stays open until FirmarPdf commits it, or until a failure rolls it
                // back.
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                // The chain is extracted from an X509Certificate2 built from the incoming
                // certificate, because ExtractChain takes the X509Certificate2 type.
                X509Certificate2 oCert = new X509Certificate2(oCertificado);
                return Firmados.FirmaDigital.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, Certificaciones.Certificado.ExtractChain(oCert), sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, sCodigoExpediente, dFecha, sOwnerPasswordSalida, this.Configuracion, sSalida, sCVE, dFechaCVE, iTipoSellado);
            }
            catch (Exception ex)
            {
                // The cleanup targets the working output set up by BeginTrans. The input file is
                // never rolled back.
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                // The error is traced before it is rethrown, so a caller that also traces records
                // the same error twice.
                throw ex;
            }
            finally
            {
                // The end record is written whether the method returns normally or the exception
                // is rethrown.
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public byte[] ObtenerHashDocumentoNuevo(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, string sCVE, DateTime dFechaCVE, int iTipoSellado, bool bConDiligencia, string sCodigoExpedienteMod, DateTime dFechaMod)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            String sSalida = sRutaDocumentoSalida;
            // With the "#" format, zero prints as an empty string. A seal type of 0 logs "Sellado
            // en obtenerhashdocumento: ", while 3 logs "...: 3". A blank value in the trace
            // therefore means 0, not that the parameter was missing.
            Trazar.Info("Sellado en obtenerhashdocumento: " + iTipoSellado.ToString("#"));
            try
            {
                // The same rule holds as in the other hash overloads. The transaction opened here
                // is committed later by FirmarPdf, and this method only rolls it back on failure.
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                X509Certificate2 oCert = new X509Certificate2(oCertificado);
                return Firmados.FirmaDigital.ObtenerHashDocumentoNuevo(sRutaDocumentoEntrada, sRutaDocumentoSalida, Certificaciones.Certificado.ExtractChain(oCert), sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, sCodigoExpediente, dFecha, sOwnerPasswordSalida, this.Configuracion, sSalida, sCVE, dFechaCVE, iTipoSellado, 
                    bConDiligencia, sCodigoExpedienteMod, dFechaMod);
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public byte[] ObtenerHashDocumentoSelloSoporteOriginal(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, string sOwnerPasswordSalida, string sCVE, DateTime dFechaCVE, string sCodigoTP, string sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                X509Certificate2 oCert = new X509Certificate2(oCertificado);
                return Firmados.FirmaDigital.ObtenerHashDocumentoSelloSoporteOriginal(sRutaDocumentoEntrada, sRutaDocumentoSalida, Certificaciones.Certificado.ExtractChain(oCert), sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, sCodigoExpediente, sOwnerPasswordSalida, this.Configuracion, sSalida, sCVE, dFechaCVE, sCodigoTP, sTextoCodigoQR, iNumPaginasPortada, iNumCopiasPorPagina);
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Método para obtener el hash de un documento PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param> 
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param> 
        /// <param name="oCertificado">Certificado de firma electrónica del documento</param> 
        /// <param name="sOwnerPasswordEntrada">Contraseña del dueño del PDF</param> 
        /// <returns>Hash del documento</returns>
        public byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                X509Certificate2 oCert = new X509Certificate2(oCertificado);
                return Firmados.FirmaDigital.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, Certificaciones.Certificado.ExtractChain(oCert), sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, iIdSello , sCodigoExpediente, dFecha, sOwnerPasswordSalida, this.Configuracion, sSalida);
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Método para obtener el hash de un documento PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param> 
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param> 
        /// <param name="oCertificado">Certificado de firma electrónica del documento</param> 
        /// <param name="sOwnerPasswordEntrada">Contraseña del dueño del PDF</param> 
        /// <returns>Hash del documento</returns>
        public byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 idSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, string sRazonFirma,
            string sLocalizacion, int[] coordsFirmaVisible, string sRutaLogoAcrobat)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                X509Certificate2 oCert = new X509Certificate2(oCertificado);
                return Firmados.FirmaDigital.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, Certificaciones.Certificado.ExtractChain(oCert), sOwnerPasswordEntrada, bEstampar,
                    bProteger, enumSelloOrganizacion, idSello, sCodigoExpediente, dFecha, sOwnerPasswordSalida, this.Configuracion, sSalida, sRazonFirma, sLocalizacion, coordsFirmaVisible,
                      sRutaLogoAcrobat);                
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Método para obtener el hash de un documento PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param> 
        /// <param name="sOwnerPasswordEntrada">Contraseña del dueño del PDF</param> 
        /// <returns>Hash del documento</returns>
        public byte[] ObtenerHashDocumento_v2(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, String cn, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 idSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                // This overload identifies the signer by a cn string instead of a certificate. No
                // chain is extracted here, and the lookup is left to FirmaDigital.
                return Firmados.FirmaDigital.ObtenerHashDocumento_v2(sRutaDocumentoEntrada, sRutaDocumentoSalida, cn, sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, idSello, sCodigoExpediente, dFecha, sOwnerPasswordSalida, this.Configuracion, sSalida);
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Método de estampación del sello en el PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        public bool EstampaPdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bEstampado = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);
                // A null owner password is passed for the input document. The overload that
                // follows forwards the caller's password in the same position.
                bEstampado = oEstampado.Estampar(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, null);
                // The commit moves the working output to the path the caller asked for. It runs
                // only when Estampar returned without an exception, whatever the boolean result.
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bEstampado;
            }
            catch (Exception ex)
            {
                // Rollback is given the working output path, which may have been rewritten by
                // BeginTrans. It is not given the caller's path, which must not be touched on
                // failure.
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);                
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public bool EstampaPdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPassword)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bEstampado = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);
                bEstampado = oEstampado.Estampar(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPassword);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bEstampado;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// Método de estampación del sello con CVE en el PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        public bool EstampaPdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPassword, 
                    string sCVE, DateTime dFechaCVE, int iTipoSellado)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bEstampado = false;
            try
            {
                // The EstamparCVE call below fills two of its arguments with false and an empty
                // string. It does not receive iIdSello.
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);
                // The fixed false and empty string take the place of the flag and password that
                // EstampaProtegePdf passes as true and an output password.
                bEstampado = oEstampado.EstamparCVE(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, sCodigoExpediente, dFecha, false,string.Empty, sOwnerPassword,
                    sCVE, dFechaCVE, iTipoSellado);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bEstampado;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public bool EstamparPdfSelloSoporteOriginal(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, string sOwnerPassword,
            string sCVE, DateTime dFechaCVE, string sCodigoTP, string sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bEstampado = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);
                // Like the CVE stamp, this call is given false and an empty string in the same two
                // positions, and only the caller's owner password.
                bEstampado = oEstampado.EstamparPdfSelloSoporteOriginal(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, sCodigoExpediente, false, string.Empty, sOwnerPassword, 
                    sCVE, dFechaCVE, sCodigoTP, sTextoCodigoQR, iNumPaginasPortada, iNumCopiasPorPagina);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bEstampado;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Protege un documento PDF contra su edición y su impresión
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sOwnerPassword">Contraseña con la que se protegerá el PDF</param>
        public bool ProtegePdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPassword)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bProtegido = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Protecciones.Proteccion oProteccion = new Protecciones.Proteccion(this.Configuracion);
                // Null stands for the input document's owner password. Use the four-argument
                // overload when the source is already protected.
                bProtegido = oProteccion.Proteger(sRutaDocumentoEntrada, sRutaDocumentoSalida, null, sOwnerPassword);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bProtegido;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Protege un documento PDF contra su edición y su impresión
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña del documento origen</param>
        public bool ProtegePdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPasswordSalida, string sOwnerPasswordEntrada)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bProtegido = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Protecciones.Proteccion oProteccion = new Protecciones.Proteccion(this.Configuracion);
                // The argument order here differs from this method's own parameter order: the
                // input password comes before the output password.
                bProtegido = oProteccion.Proteger(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, sOwnerPasswordSalida);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bProtegido;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Firma digitalmente datos (Mensaje) usando un certificado de cliente (Firma del Solicitante)
        /// </summary>
        /// <param name="sDatos">Mensaje a firmar</param>
        /// <param name="cert">Certificado del cliente para firmar el hash del mensaje</param>
        /// <returns>Array de bytes con la firma del objeto Certificado</returns>
        public byte[] FirmaDatos(byte[] sDatos, X509Certificate2 cert)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // This signs the raw message bytes with the client certificate. No PDF or file
                // transaction is involved.
                return Firmados.FirmaDigital.FirmaMsg(sDatos, cert);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Firma digitalmente datos (Mensaje) usando un certificado de cliente (Firma del Solicitante)
        /// </summary>
        /// <param name="sDatos">Mensaje a firmar</param>
        /// <param name="cert">Certificado del cliente para firmar el hash del mensaje</param>
        /// <returns>Array de bytes con la firma del objeto Certificado</returns>
        public byte[] FirmaDatos(String sDatos, X509Certificate2 cert)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The string overload hands the text to FirmaMsg. How it is converted to bytes is
                // decided there.
                return Firmados.FirmaDigital.FirmaMsg(sDatos, cert);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba que la firma indicada es del certificado(el que viene) y que el mensaje se corresponde con el que viene 
        /// en la firma
        /// </summary>
        /// <param name="sDatos">Mensaje a verificar</param>
        /// <param name="sCadenaFirmada">Firma que se desea evaluar</param>
        /// <param name="cert">Certificado del cliente con el que se verficará la validez de la firma</param>
        /// <returns>true o false indicando si la firma es la del certificado que se indica</returns>
        public bool VerificarFirmaDatos(String sDatos, Byte[] sCadenaFirmada, X509Certificate2 cert)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // Verification also takes the cached configuration, so the first call may trigger
                // loading it.
                return Firmados.FirmaDigital.VerificarFirma(sDatos, sCadenaFirmada, cert, Configuracion);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Firma el hash
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="oHashToSign">Hash del documento</param>
        /// <param name="bUsarHoraLocal">Variable Boolean que indica si en la firma se pone la fecha local, en caso de no estar seleccionado se pone la fecha y hora atómica</param>
        public byte[] FirmarHashDocumento(string sRutaDocumentoEntrada, byte[] oHashToSign, X509Certificate2 oCert, bool bUsarHoraLocal)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // bUsarHoraLocal selects between the local clock and the external time source for
                // the signing time. The input path links this signature to the pending document.
                return Firmados.FirmaDigital.FirmaHash(sRutaDocumentoEntrada, oHashToSign, oCert, bUsarHoraLocal);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// Estampa sobre un PDF la firma digital del hash
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="oHashSigned">Objeto byte[], cadena devuelta por la funcion FirmaHash</param>
        /// <returns>Booleano que indica el éxito de la operación de firmado</returns>
        public bool FirmarPdf(String sRutaDocumentoEntrada, byte[] oHashSigned)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            bool bFirmado = false;
            String sSalidaOriginal = String.Empty;
            String sTemporal = String.Empty;
            try
            {
                // The final destination and the working file are both derived from the input path,
                // not passed in. This call must therefore get the same input path that was given
                // to the ObtenerHashDocumento step that opened the transaction.
                sSalidaOriginal = Firmados.FirmaDigital.GetSalidaOriginal(sRutaDocumentoEntrada);
                sTemporal = Firmados.FirmaDigital.GetTemporal(sRutaDocumentoEntrada);
                // oHashSigned must be the output of FirmarHashDocumento for this same input path.
                // It is injected into the document prepared by the earlier hash step.
                bFirmado = Firmados.FirmaDigital.FirmarPdf(sRutaDocumentoEntrada, oHashSigned);
                // The commit happens only after the signature has been injected. A document is
                // never published at its final path in a half-signed state.
                Ficheros.Fichero.CommitTrans(sSalidaOriginal, sTemporal);
                return bFirmado;
            }
            catch (Exception ex)
            {
                // sTemporal is still empty if either path lookup threw first. Rollback then
                // receives an empty string.
                Ficheros.Fichero.RollbackTrans(sTemporal);                
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Método para obtener el TimeStamp de una firma
        /// </summary>
        /// <param name="oHashSigned">Contenido de la firma</param>
        public byte[] InsertarTimeStamp(byte[] oHashSigned)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // This returns the signature with a timestamp added. The document itself is not
                // modified.
                return TimeStampTokenService.InsertTimeStamp(oHashSigned);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Firmados.FirmaDigital).ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Busca un certificado en el almacén de certificados "My" en la máquina local en la cuenta del proceso actual, 
        /// almacénado en el fichero indicado.
        /// </summary>
        /// <param name="sEntidadCertificadora">Nombre de la entidad certificadora ("FNMT", "DNIe" o "ANF")</param>
        /// <param name="sClave">Valor de la clave con la que localizar el certificado</param>
        /// <param name="enumTipoClaveCertificado">Tipo de clave con la que localizaremos el certificado</param>
        /// <returns>Certificado localizado</returns>
        public X509Certificate2 ObtenerCertificado(string sEntidadCertificadora, string sClave, TipoClaveCertificado enumTipoClaveCertificado)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The entity name and the key type together determine how the certificate is
                // matched in the store.
                return Certificaciones.Certificado.ObtenerCertificado(sEntidadCertificadora, sClave, enumTipoClaveCertificado);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Devuelve el certificado raiz de la CA asociado a la entidad indicada.
        /// </summary>
        /// <param name="sNombreEntidad">Nombre de la entidad</param>
        /// <returns>Certificado de la CA raiz de la entidad indicada.</returns>
        public X509Certificate2 ObtenerCertificadoRoot(string sNombreEntidad)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The entity name is looked up directly. It is not passed through GetCaRoot as in
                // the certificate overload.
                return Certificaciones.Certificado.ObtenerCertificadoRoot(sNombreEntidad);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Devuelve el certificado raiz del certificado de la CA asociado a un Certificado.        
        /// </summary>
        /// <param name="oCert">Certificado .Net, para obtener su CA.</param>
        /// <returns>Certificado de la CA raiz de la entidad indicada.</returns>
        public X509Certificate2 ObtenerCertificadoRoot(X509Certificate2 oCert)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                string sCA = Certificaciones.Certificado.ObtenerCA(oCert);
                // The CA name read from the certificate is mapped through the configuration to the
                // name of its root entry, and that root is then loaded. An unknown CA depends on
                // how GetCaRoot handles it.
                string sNombreEntidad = this.Configuracion.GetCaRoot(sCA); 
                return Certificaciones.Certificado.ObtenerCertificadoRoot(sNombreEntidad);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado del certificado mediante OCSP
        /// </summary>
        /// <param name="oCert">Certificado del cliente</param>
        /// <param name="oCertIssuer">Certificado de la entidad emisoria del certificado</param>
        /// <returns>Estado del certificado según la respuesta OCSP</returns>
        public TipoRespuestaOCSP ComprobarCertificadosOSCP(X509Certificate oCert, X509Certificate oCertIssuer)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The issuer is passed in by the caller. No root lookup through the configuration
                // happens in this overload.
                return Certificaciones.Certificado.ComprobarOCSP(oCert, oCertIssuer, this.Configuracion);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado del certificado mediante OCSP
        /// </summary>
        /// <param name="oCert">Certificado del cliente</param>
        /// <returns>Estado del certificado según la respuesta OCSP</returns>
        public TipoRespuestaOCSP ComprobarCertificadosOSCP(X509Certificate2 oCert)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The certificate used as the OCSP issuer is the root resolved through the
                // configuration, not a certificate taken from oCert's own chain.
                X509Certificate2 oIssuerCert = this.ObtenerCertificadoRoot(oCert);
                return Certificaciones.Certificado.ComprobarOCSP(oCert, oIssuerCert, this.Configuracion);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado del certificado mediante OCSP
        /// </summary>
        /// <param name="oCert">Certificado del cliente</param>
        /// <param name="dFechaCertificacion">Fecha de certificación</param>
        /// <param name="respuestaOcsp">Respuesta OCSP obtenida</param>
        /// <returns>Estado del certificado según la respuesta OCSP</returns>
        public TipoRespuestaOCSP ComprobarCertificadosOSCP(X509Certificate2 oCert, DateTime dFechaCertificacion, ref byte[] respuestaOcsp)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The issuer is resolved the same way as in the one-argument overload. The
                // certification date and the raw OCSP response variable are passed through, so the
                // caller can keep the response bytes.
                X509Certificate2 oIssuerCert = this.ObtenerCertificadoRoot(oCert);
                return Certificaciones.Certificado.ComprobarOCSP(oCert, oIssuerCert, this.Configuracion, dFechaCertificacion, ref respuestaOcsp);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public TipoRespuestaOCSP ComprobarCertificadosOSCP(string sNumeroSerie, string sCa, DateTime dFechaFinValidezCertificado, DateTime dFechaCertificacion, ref byte[] respuestaOcsp)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // Only the serial number and the CA name are available here, so the root is looked
                // up by name. There is no certificate to read the CA from.
                string sRootCa = this.Configuracion.GetCaRoot(sCa);
                X509Certificate2 oIssuerCert = this.ObtenerCertificadoRoot(sRootCa);
                // The certificate's end-of-validity date goes to ComprobarOCSP together with the
                // certification date.
                return Certificaciones.Certificado.ComprobarOCSP(sNumeroSerie, sCa, oIssuerCert, this.Configuracion, dFechaFinValidezCertificado, dFechaCertificacion, ref respuestaOcsp);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// Función que obtiene todos los certificados con los que está firmado un PDF
        /// </summary>
        /// <param name="sRutaDocumento">Ruta del documento PDF</param>
        /// <returns>Devuelve un objeto de tipo ArrayList que contiene todos los certificados de firma del documento PDF</returns>
        public ArrayList ObtenerCertificadosDocumento(string sRutaDocumento, ref bool bExisteFirmaNoEvaluable)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // bExisteFirmaNoEvaluable is set by the call when some signature could not be
                // evaluated. The returned list then covers only the signatures that could be read.
                return Certificaciones.Certificado.ObtenerFirmasCertificado(sRutaDocumento, ref bExisteFirmaNoEvaluable);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Función que obtiene todos los certificados con los que está firmado un PDF
        /// </summary>
        /// <param name="sRutaDocumento">Ruta del documento PDF</param>
        /// <param name="Certificados">Certificados de firma del documento PDF</param>
        /// <param name="FechasFirmas">Fechas de las firmas del documento PDF</param>
        public bool ObtenerCertificadosDocumento(string sRutaDocumento, ref bool bExisteFirmaNoEvaluable, ref ArrayList Certificados, ref ArrayList FechasFirmas)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // Both lists are filled through ref parameters. The boolean result comes straight
                // from ObtenerFirmasCertificado.
                return Certificaciones.Certificado.ObtenerFirmasCertificado(sRutaDocumento, ref bExisteFirmaNoEvaluable,ref Certificados, ref FechasFirmas);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Función que borra el certificado del firmante o firmantes de un PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sEntidadCertificadora">Nombre de la entidad certificadora ("FNMT", "DNIe" o "ANF")</param>
        /// <param name="sClave">Valor de la clave con la que localizar el certificado</param>
        /// <param name="enumTipoClave">Tipo de clave con la que localizaremos el certificado</param>
        public bool BorrarCertificadosDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sEntidadCertificadora, string sClave, TipoClaveCertificado enumTipoClave)
        {

            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // A null owner password is used for an unprotected input. Success is reported as
                // true, and any failure arrives as an exception instead of false.
                Certificaciones.Certificado.BorrarFirmasCertificado(sRutaDocumentoEntrada, sRutaDocumentoSalida, sEntidadCertificadora, sClave, enumTipoClave, null);
                return true;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Función que borra el certificado del firmante o firmantes de un PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sEntidadCertificadora">Nombre de la entidad certificadora ("FNMT", "DNIe" o "ANF")</param>
        /// <param name="sClave">Valor de la clave con la que localizar el certificado</param>
        /// <param name="enumTipoClave">Tipo de clave con la que localizaremos el certificado</param>
        public bool BorrarCertificadosDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sEntidadCertificadora, string sClave, TipoClaveCertificado enumTipoClave, string sOwnerPassword)
        {

            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // This removes only the signatures whose certificate matches the given entity and
                // key.
                Certificaciones.Certificado.BorrarFirmasCertificado(sRutaDocumentoEntrada, sRutaDocumentoSalida, sEntidadCertificadora, sClave, enumTipoClave, sOwnerPassword);
                return true;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Función que borra los certificados de un PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        public bool BorrarCertificadosDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida)
        {

            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // Null entity and null key select every signature. NumeroSerie only fills the
                // required key-type argument and has no effect without a key.
                Certificaciones.Certificado.BorrarFirmasCertificado(sRutaDocumentoEntrada, sRutaDocumentoSalida, null, null, TipoClaveCertificado.NumeroSerie, null);
                return true;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Función que borra los certificados de un PDF
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        public bool BorrarCertificadosDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPassword)
        {

            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // This removes every signature, as the previous overload does, but on an input
                // protected by an owner password.
                Certificaciones.Certificado.BorrarFirmasCertificado(sRutaDocumentoEntrada, sRutaDocumentoSalida, null, null, TipoClaveCertificado.NumeroSerie, sOwnerPassword);
                return true;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Método para estampar un PDF, cerrándolo a la firma y para que sea de sólo lectura
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        public bool EstampaProtegePdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha,
            string sOwnerPasswordSalida)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bProtegido = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);
                // In this call, true and the output password occupy the positions that the plain
                // EstampaPdf overload omits. Null is passed for the input document's password.
                bProtegido = oEstampado.Estampar(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, true, sOwnerPasswordSalida, null);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bProtegido;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


         /// <summary>
        /// Método para estampar un PDF, cerrándolo a la firma y para que sea de sólo lectura
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento destino</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña del documento origen</param>
        public bool EstampaProtegePdf(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha,
            string sOwnerPasswordSalida, string sOwnerPasswordEntrada)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            string sSalida = sRutaDocumentoSalida;
            bool bProtegido = false;
            try
            {
                Ficheros.Fichero.BeginTrans(ref sSalida, ref sRutaDocumentoSalida, ref sRutaDocumentoEntrada);
                Estampaciones.Estampacion oEstampado = new Estampaciones.Estampacion(this.Configuracion);                
                // This is the same call with the input document's password supplied, for sources
                // that are already protected.
                bProtegido = oEstampado.Estampar(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, true, sOwnerPasswordSalida, sOwnerPasswordEntrada);
                Ficheros.Fichero.CommitTrans(sSalida, sRutaDocumentoSalida);
                return bProtegido;
            }
            catch (Exception ex)
            {
                Ficheros.Fichero.RollbackTrans(sRutaDocumentoSalida);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña de documento origen, se utiliza para saber si el PDF de entrada puede ser modificado</param>
        /// <param name="bEstampar">Flag activo si se estampará el documento, en caso de no serlo le quita los permisos de modificar anotaciones</param>
        /// <param name="bProteger">Flag activo si se protegerá el documento</param>
        /// <param name="enumSelloOrganizacion">Enumerado que identifica al sello</param>
        /// <param name="sCodigoExpediente">Texto que indica el número de expediente</param>
        /// <param name="dFecha">Fecha del sello</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparProtegerPdfServidor(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, bool bUsarHoraLocal)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                byte[] oHashSigned;

                // The three calls form one signing sequence, and their order matters. The hash
                // step stamps and protects the document and opens the file transaction. The
                // signing step signs that hash. FirmarPdf injects the signature and commits. All
                // three take the caller's original input path, because later steps find the
                // pending work through that path.
                oHashSigned = this.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger, enumSelloOrganizacion,
                    iIdSello , sCodigoExpediente, dFecha, sOwnerPasswordSalida);
                // Despite its name, oHashSigned holds the unsigned document hash here. bf is the
                // signature produced from it.
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);
                           
                // A failure in the signing step is rethrown from this method without calling
                // FirmarPdf. The commit then never runs.
                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);
                            
                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado, estampando el sello con CVE.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparProtegerPdfServidor(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, bool bUsarHoraLocal, string sCVE, DateTime dFechaCVE, int iTipoSellado)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                byte[] oHashSigned;
                // This is the CVE variant of the same three-step sequence. The CVE, its date and
                // the seal type are used only in the hash step, where the stamp is drawn before
                // hashing.
                oHashSigned = this.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger, enumSelloOrganizacion,
                    sCodigoExpediente, dFecha, sOwnerPasswordSalida, sCVE, dFechaCVE, iTipoSellado);
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);
                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);
                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña de documento origen, se utiliza para saber si el PDF de entrada puede ser modificado</param>
        /// <param name="bEstampar">Flag activo si se estampará el documento, en caso de no serlo le quita los permisos de modificar anotaciones</param>
        /// <param name="bProteger">Flag activo si se protegerá el documento</param>
        /// <param name="enumSelloOrganizacion">Enumerado que identifica al sello</param>
        /// <param name="sCodigoExpediente">Texto que indica el número de expediente</param>
        /// <param name="dFecha">Fecha del sello</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <param name="bConDiligencia">True si incluye diligencia de sellado o false si no la incluye</param>
        /// <param name="sCodigoExpedienteMod">Código de Expediente con el que se modifica la ficha en expedientes</param>
        /// <param name="dFechaMod">Fecha de la Modificación</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparProtegerPdfServidorNuevo(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, 
            bool bProteger, SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, bool bUsarHoraLocal, 
            string sCVE, DateTime dFechaCVE, int iTipoSellado, bool bConDiligencia, string sCodigoExpedienteMod, DateTime dFechaMod)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            // The "#" format turns a seal type of 0 into an empty string in this trace line, just
            // as in ObtenerHashDocumentoNuevo.
            Trazar.Info("Sellado en FirmarEstamparProtegerPdfServidor: " + iTipoSellado.ToString("#"));
            try
            {
                byte[] oHashSigned;
                // The seal type, the diligence flag, the modified file code and the modification
                // date all take effect in the hash step. Once the hash is computed, the visible
                // content is fixed.
                oHashSigned = this.ObtenerHashDocumentoNuevo(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger, enumSelloOrganizacion,
                    sCodigoExpediente, dFecha, sOwnerPasswordSalida, sCVE, dFechaCVE, iTipoSellado, bConDiligencia, sCodigoExpedienteMod, dFechaMod);
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);
                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);
                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña de documento origen, se utiliza para saber si el PDF de entrada puede ser modificado</param>
        /// <param name="bEstampar">Flag activo si se estampará el documento, en caso de no serlo le quita los permisos de modificar anotaciones</param>
        /// <param name="bProteger">Flag activo si se protegerá el documento</param>
        /// <param name="enumSelloOrganizacion">Enumerado que identifica al sello</param>
        /// <param name="sCodigoExpediente">Texto que indica el número de expediente</param>
        /// <param name="dFecha">Fecha del sello</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparProtegerPdfServidor(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 idSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, bool bUsarHoraLocal, string sRazonFirma,
            string sLocalizacion, int[] coordsFirmaVisible, string sRutaLogoAcrobat)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                byte[] oHashSigned;

                // The reason, location, visible signature box and logo path go into the hash step.
                // They become part of the signed revision, not something added after signing.
                oHashSigned = this.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, idSello , sCodigoExpediente, dFecha, sOwnerPasswordSalida, sRazonFirma, sLocalizacion, coordsFirmaVisible, sRutaLogoAcrobat);
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);

                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);

                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordEntrada">Contraseña de documento origen, se utiliza para saber si el PDF de entrada puede ser modificado</param>
        /// <param name="bEstampar">Flag activo si se estampará el documento, en caso de no serlo le quita los permisos de modificar anotaciones</param>
        /// <param name="bProteger">Flag activo si se protegerá el documento</param>
        /// <param name="enumSelloOrganizacion">Enumerado que identifica al sello</param>
        /// <param name="sCodigoExpediente">Texto que indica el número de expediente</param>
        /// <param name="dFecha">Fecha del sello</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparProtegerPdfServidor(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
            SelloOrganizacion enumSelloOrganizacion, Int32 idSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, bool bUsarHoraLocal, string sRazonFirma,
            string sLocalizacion, int[] coordsFirmaVisible, string sRutaLogoAcrobat, bool bRotarDocumento)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // Every page is set to 90 degrees before the hash is taken. The stamp, the visible
                // signature and the signed bytes are therefore computed on the rotated layout.
                if (bRotarDocumento)
                {
                    this.RotarPdf(sRutaDocumentoEntrada, 90);
                }

                byte[] oHashSigned;

                oHashSigned = this.ObtenerHashDocumento(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, idSello, sCodigoExpediente, dFecha, sOwnerPasswordSalida, sRazonFirma, sLocalizacion, coordsFirmaVisible, sRutaLogoAcrobat);
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);

                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);

                // This runs after FirmarPdf has finished with the document. It sets /Rotate to 180
                // on the file at the input path, as an absolute value and not relative to the
                // earlier 90.
                if (bRotarDocumento)
                {
                    this.RotarPdf(sRutaDocumentoEntrada, 180);
                }

                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Obtiene el hash del documento, a partir de el, firma el hash utilizando el certificado proporcionado y a continuación lo inyecta en el PDF que
        /// se ha proporcionado.
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Path del documento origen</param>
        /// <param name="sRutaDocumentoSalida">Path del documento destino</param>
        /// <param name="oCertificado">Certificado X509, con el que se firmará</param>
        /// <param name="sOwnerPasswordSalida">Contraseña con la que se protegerá el PDF</param>
        /// <returns>Booleano que informa de sí ha ido bien la operación detallada</returns>
        public bool FirmarEstamparPdfSelloSoporteOriginal(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate2 oCertificado, string sOwnerPasswordEntrada, bool bEstampar, bool bProteger,
           SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, string sOwnerPasswordSalida, bool bUsarHoraLocal, string sCVE, DateTime dFechaCVE, string sCodigoTP, string sTextoCodigoQR,
           int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                byte[] oHashSigned;
                // The cover page count and copies per page affect the stamping done before
                // hashing. The signing and injection steps do not receive them.
                oHashSigned = this.ObtenerHashDocumentoSelloSoporteOriginal(sRutaDocumentoEntrada, sRutaDocumentoSalida, oCertificado, sOwnerPasswordEntrada, bEstampar, bProteger,
                    enumSelloOrganizacion, sCodigoExpediente, sOwnerPasswordSalida, sCVE, dFechaCVE, sCodigoTP, sTextoCodigoQR, iNumPaginasPortada, iNumCopiasPorPagina);
                byte[] bf = this.FirmarHashDocumento(sRutaDocumentoEntrada, oHashSigned, oCertificado, bUsarHoraLocal);
                bool bFirmado = this.FirmarPdf(sRutaDocumentoEntrada, bf);

                return bFirmado;
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public string CalcularHash(string sRutaFichero)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // This returns the file hash as a string. Neither the configuration nor the file
                // transactions are used.
                return AldeVex.CEv2.Misc.IOUtils.CalcularHash(sRutaFichero);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// Obtiene el dni de una cadena de texto
        /// </summary>
        public string[] BuscarDNI(string sCadena)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The result is an array because the text may contain more than one ID number.
                return Misc.Utils.BuscarDNI(sCadena);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// No start or end trace is written, and failures here propagate without the Trazar.Error
        /// call the other methods make.
        /// </summary>
        public void RotarPdf(string sRutaPdf, int iGrados)
        { 
            
            // A missing file is not an error here. The method returns silently, so callers get no
            // signal that nothing was rotated.
            if (File.Exists(sRutaPdf))
            {
                int iUltimaPosicion = sRutaPdf.LastIndexOf(".");

                // A path with no dot, or whose only dot is the first character, has no base name
                // to build the temporary file from. In that case the method returns without
                // touching the file or raising an error.
                if (iUltimaPosicion > 0)
                {

                    // The temporary copy sits beside the original and keeps its base name. For
                    // example, "C:\docs\acta.pdf" gives "C:\docs\acta_temp.pdf". The reader works
                    // on this copy so that the stamper can recreate the original path with
                    // FileMode.Create while the pages are still being read.
                    string sRutaTemporal = sRutaPdf.Substring(0, iUltimaPosicion) +  "_temp.pdf";

                    File.Copy(sRutaPdf, sRutaTemporal);                    

                    // The reader opens the copy without a password, so a document protected
                    // against opening cannot be rotated here.
                    iTextSharp.text.pdf.PdfReader oReader = new iTextSharp.text.pdf.PdfReader(sRutaTemporal);
                    for (int i = 1; i <= oReader.NumberOfPages; i++)
                    {
                        // This writes the page's /Rotate entry as an absolute value, replacing any
                        // rotation already there. It does not add to it. Calling with 90 and then
                        // with 180 leaves every page at 180, not 270. PDF only accepts multiples
                        // of 90 here.
                        oReader.GetPageN(i).Put(iTextSharp.text.pdf.PdfName.Rotate, new iTextSharp.text.pdf.PdfNumber(iGrados));
                    }

                    // Closing the stamper writes the rotated document over the original path. It
                    // must happen before the reader closes, because the stamper still reads pages
                    // from the reader.
                    iTextSharp.text.pdf.PdfStamper oStamper = new iTextSharp.text.pdf.PdfStamper(oReader, new FileStream(sRutaPdf, FileMode.Create));                    
                    oStamper.Close();
                    oReader.Close();
                    // The temporary copy is removed only after a full success. If an exception is
                    // thrown earlier, "_temp.pdf" stays on disk.
                    File.Delete(sRutaTemporal);
                }
            }
        }

        /// <summary>
        /// Genera la configuración por defecto serializada en el fichero indicado
        /// </summary>
        /// <param name="sRutaFichero">ruta de la configuración serializada</param>
        public void SerializaConfiguracion(string sRutaFichero)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // The argument true builds the default configuration that is written out. The
                // configuration cached by this instance is not modified.
                CE2Config oConfigurador = new CE2Config(true);
                // Serializar writes to the path given here. The Configuracion property reads its
                // file from the app setting, so the new file is used only if both paths are the
                // same.
                CE2ConfigFactory.Serializar(oConfigurador, sRutaFichero);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Deserializa la configuración del fichero indicado
        /// </summary>
        /// <param name="sRutaFichero">ruta de la configuración serializada</param>
        public void DeserializaConfiguracion(string sRutaFichero)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                CE2Config oConfigurador = CE2ConfigFactory.Deserializar(sRutaFichero);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

    }

}
