using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using iTextSharp;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.X509;
using Org.BouncyCastle.Crypto;
using AldeVex.CEv2.Misc;
using AldeVex.CEv2.Firmados;
using AldeVex.CEv2.Parametrizaciones;
using AldeVex.CEv2.Estampaciones;
using AldeVex.CEv2.Protecciones;
using AldeVex.CEv2.Trazados;
using System.Xml.Serialization;
using AldeVex.CEv2.Properties;
using X509Certificate = Org.BouncyCastle.X509.X509Certificate;
using PdfPKCS7 = iTextSharp.text.pdf.PdfPkcs7;

namespace AldeVex.CEv2.Firmados
{
    /// <summary>
    /// Clase que ofrece toda la gestión referente a documentación sellada electrónicamente en PDF
    /// </summary>
    internal static class FirmaDigital
    {
        /// <summary>
        /// Cadena de texto que identifica el Time Stamp Token
        /// </summary>
        private const string ID_TIME_STAMP_TOKEN = "1.2.840.113549.1.9.16.2.14";

        /// <summary>
        /// Diccionario en el que se van guardando los temporales de firma asociados a los documentos
        /// </summary>
        private static Dictionary<string, AldeVex.CEv2.Misc.ElementoEncolado> cola = new Dictionary<string, AldeVex.CEv2.Misc.ElementoEncolado>();

        /// <summary>
        /// Cola con los documentos pendientes de sellarse que se van añadiendo
        /// </summary>
        internal static Dictionary<string, AldeVex.CEv2.Misc.ElementoEncolado> Cola
        {
            get { return FirmaDigital.cola; }
            set { FirmaDigital.cola = value; }
        }

		/// <summary>
		/// Añadir un documento a la cola
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
        /// <param name="bProteger">Si se quiere proteger el documento resultante</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Elemento en cola de sellado</returns>
        private static AldeVex.CEv2.Misc.ElementoEncolado Add(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, bool bProteger, string sRutaDocumentoSalidaOriginal)
        {
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				return Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, null, bProteger, sRutaDocumentoSalidaOriginal);
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
        }

		/// <summary>
		/// Añadir un documento a la cola
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="sOwnerPassword">Contraseña del documento de entrada si es que ya estaba protegido</param>
		/// <param name="bProteger">Si se quiere proteger el documento resultante</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Elemento en cola de sellado</returns>
		private static AldeVex.CEv2.Misc.ElementoEncolado Add(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPassword, bool bProteger, string sRutaDocumentoSalidaOriginal)
        {
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfReader oPdfReader = null;
			PdfStamper oPdfStamper = null;
			FileStream fsPdfTemporal = null;
            try
            {
                // No se puede añadir si está en la cola, con bloqueo de ficheros o accediendo a alguno
                if (cola.ContainsKey(sRutaDocumentoEntrada))
                {
                    if (cola[sRutaDocumentoEntrada].DebeBorrarse)
                    {
                        // Si ya se había terminado de firmar, y es otra vez la misma petición
                        Remove(sRutaDocumentoEntrada);
                    }
                    else
                    {
                        throw new Exception(Resources.ERROR_FILE_HANDLED);
                    }
                }


				// Comprobar parámetros de entrada
				AldeVex.CEv2.Misc.IOUtils.ComprobarArgumentos(sRutaDocumentoEntrada, sRutaDocumentoSalida);

				// Abrir documento de entrada
                if (sOwnerPassword != null)
                {
                    ASCIIEncoding enc = new ASCIIEncoding();
                    oPdfReader = new PdfReader(sRutaDocumentoEntrada, enc.GetBytes(sOwnerPassword));
                }
                else
					oPdfReader = new PdfReader(sRutaDocumentoEntrada);

				// Abrir documento temporal de salida
				fsPdfTemporal = new FileStream(sRutaDocumentoSalida, FileMode.Create, FileAccess.Write);

				// Guardar en el stamper
                oPdfStamper = PdfStamper.CreateSignature(oPdfReader, fsPdfTemporal, '\x0', null, (bProteger) ? false : true);

				// Añadir a la cola 
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = new AldeVex.CEv2.Misc.ElementoEncolado(oPdfStamper, fsPdfTemporal, sRutaDocumentoSalida, sRutaDocumentoSalidaOriginal);

                cola.Add(sRutaDocumentoEntrada, oElementoEncolado);

				return oElementoEncolado;
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtener un documento de la cola
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <returns>Documento de la cola</returns>
		private static AldeVex.CEv2.Misc.ElementoEncolado Get(string sRutaDocumentoEntrada)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				// Comprobar si el documento ya está en la cola
				if (!cola.ContainsKey(sRutaDocumentoEntrada))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}
				// Obtenerlo de la cola
				return cola[sRutaDocumentoEntrada];
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtener la ruta del temporal de firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <returns>Ruta del documento temporal de firma</returns>
		public static string GetTemporal(string sRutaDocumentoEntrada)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				if (!cola.ContainsKey(sRutaDocumentoEntrada))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}
				else
					return cola[sRutaDocumentoEntrada].RutaTemporal;
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

		/// <summary>
		/// Obtener la ruta del documento de salida sin firmar
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <returns>Ruta del documento de salida sin firmar</returns>
        public static string GetSalidaOriginal(string sRutaDocumentoEntrada)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				if (!cola.ContainsKey(sRutaDocumentoEntrada))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}
				else
					return cola[sRutaDocumentoEntrada].RutaSalidaOriginal;
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
        }

		/// <summary>
		/// Retiar un documento de la cola
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <returns>Documento de la cola</returns>
		private static AldeVex.CEv2.Misc.ElementoEncolado Retrieve(string sRutaDocumentoEntrada)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				// Comprobar si el documento ya está en la cola
				if (!cola.ContainsKey(sRutaDocumentoEntrada))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}

				// Obtener bloque de la cola
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = cola[sRutaDocumentoEntrada];
				// Borrar de la cola
				cola.Remove(sRutaDocumentoEntrada);
				// Devolver
				return oElementoEncolado;
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

        /// <summary>
        /// Borra un elemento de la cola y su documento temporal de firma
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
        private static void Remove(string sRutaDocumentoEntrada)
        {
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				// Comprobar si el documento ya está en la cola
				if (!cola.ContainsKey(sRutaDocumentoEntrada))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}

				// Obtener bloque de la cola
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = cola[sRutaDocumentoEntrada];

				try
				{
					// Cerrar bloqueo de documento temporal
					oElementoEncolado.CerrarTemporal();
				}
				catch { }
				try
				{
					// Borrar documento temporal
					File.Delete(oElementoEncolado.RutaTemporal);
				}
				catch { }
				try
				{
					// Liberar el reader
					oElementoEncolado.Stamper.Reader.Close();
				}
				catch { }
				try
				{
					// Liberar el stamper
					oElementoEncolado.Stamper.Close();
				}
				catch { }
				// Eliminar de la cola
				cola.Remove(sRutaDocumentoEntrada);

			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

        /// <summary>
        /// Comprueba si un fichero está en la cola de pendientes
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
        /// <returns>Devuelve si está en la cola</returns>
        private static bool Contains(string sRutaDocumentoEntrada)
        {
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				return cola.ContainsKey(sRutaDocumentoEntrada);
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Firma un array de bytes a nivel de mensaje PKCS7
		/// </summary>
		/// <param name="text">Array de bytes a firmar</param>
		/// <param name="cert">Certificado con el que se firma</param>
		/// <returns>Array de bytes con la firma</returns>
		public static byte[] FirmaMsg(Byte[] text, X509Certificate2 cert)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				//Sign the message
				ContentInfo contentInfo = new ContentInfo(text);
				SignedCms signedCms = new SignedCms(contentInfo, true);
				CmsSigner cmsSigner = new CmsSigner(cert);
				cmsSigner.IncludeOption = X509IncludeOption.EndCertOnly;
				signedCms.ComputeSignature(cmsSigner, false);
				return signedCms.Encode();
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Firma una cadena de texto a nivel de mensaje PKCS7
		/// </summary>
		/// <param name="text">Cadena de texto a firmar</param>
		/// <param name="cert">Certificado con que se firma</param>
		/// <returns>Array de bytes con la firma</returns>
		public static byte[] FirmaMsg(String text, X509Certificate2 cert)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				UnicodeEncoding enc = new UnicodeEncoding();
				Byte[] bytesToSign = enc.GetBytes(text);
				return FirmaMsg(bytesToSign, cert);
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}
		/// <summary>
		/// Verifica la firma de una cadena de texto
		/// </summary>
		/// <param name="sCadena">Cadena firmada</param>
		/// <param name="sCadenaFirmada">Firma</param>
		/// <param name="cert">Certificado utilizado para la firma</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <returns>Si la lógica de la firma es correcta o no</returns>
        public static bool VerificarFirma(string sCadena, byte[] sCadenaFirmada, X509Certificate2 cert, CE2Config oCE2Config)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				// Obtener la clave pública del certificado
				RSACryptoServiceProvider oRSA = (RSACryptoServiceProvider)cert.PublicKey.Key;
				SHA1Managed sha1 = new SHA1Managed();
				// Pasar a bytes la cadena a firmar
				UnicodeEncoding enc = new UnicodeEncoding();
				byte[] aBytesAFirmar = enc.GetBytes(sCadena);
				// Calcular hash de los bytes a firmar
				byte[] aHash = sha1.ComputeHash(aBytesAFirmar);
				// Comprobar la validez de la firma respecto al hash con la clave pública
				return oRSA.VerifyHash(aHash, CryptoConfig.MapNameToOID(oCE2Config.FirmaAlgoritmo), sCadenaFirmada);
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Verifica la firma de una cadena de texto
		/// </summary>
		/// <param name="sCadena">Cadena firmada</param>
		/// <param name="sCadenaFirmada">Firma</param>
		/// <param name="sRutaExportacionPublica">Cadena de caracteres de la exportacion pública del certificado</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <returns>Si la lógica de la firma es correcta o no</returns>
        public static bool VerificarFirma(string sCadena, byte[] sCadenaFirmada, string sRutaExportacionPublica, CE2Config oCE2Config)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				// Crear el certificado a partir de la exportación pública
				X509Certificate2 cert = new X509Certificate2(sRutaExportacionPublica);

				// Obtener la clave pública del certificado
				RSACryptoServiceProvider oRSA = (RSACryptoServiceProvider)cert.PublicKey.Key;
				SHA1Managed sha1 = new SHA1Managed();
				// Pasar a bytes la cadena a firmar
				UnicodeEncoding enc = new UnicodeEncoding();
				byte[] aBytesAFirmar = enc.GetBytes(sCadena);
				// Calcular hash de los bytes a firmar
				byte[] aHash = sha1.ComputeHash(aBytesAFirmar);
				// Comprobar la validez de la firma respecto al hash con la clave pública
				return oRSA.VerifyHash(aHash, CryptoConfig.MapNameToOID(oCE2Config.FirmaAlgoritmo), sCadenaFirmada);
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>        
		/// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
        public static byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal, String sCVE, DateTime dFechaCVE, int iTipoSellado)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
				stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
				sap.Reason = "";
				sap.Contact = oCE2Config.FirmaContacto;
				sap.Location = oCE2Config.FirmaLocalizacion;
				// Estampar
				if (bEstampa)
				{
					sap.Reason = oCE2Config.FirmaRazon;
				}
				sap.Acro6Layers = true;
                sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
                if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, sCodigoExpediente, dFecha, sOwnerPasswordEntrada, sCVE, dFechaCVE, iTipoSellado);
				}

				return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

        /// <summary>
        /// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
        /// <param name="oCert">Certificados (cadena de confianza)</param>
        /// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
        /// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
        /// <param name="dFecha">Fecha de presentación</param>
        /// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
        /// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
        /// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
        /// <returns>Hash para firmar del documento en formato RFC3852</returns>
        public static byte[] ObtenerHashDocumentoNuevo(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal, String sCVE, DateTime dFechaCVE, int iTipoSellado, bool bConDiligencia, string sCodigoExpedienteMod, DateTime dFechaMod)
        {
            Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            PdfStamper stamper = null;
            try
            {
                // Meter el documento en la cola de sellado
                AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);

                // Obtener stamper
                stamper = oElementoEncolado.Stamper;
                stamper.MoreInfo = oCE2Config.getMetaData();
                stamper.XmpMetadata = oCE2Config.getStreamedMetaData();

                // Proteger
                if (bProtege)
                {
                    AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
                    oProteccion.Proteger(stamper, sOwnerPasswordSalida);
                }

                PdfSignatureAppearance sap = stamper.SignatureAppearance;
                sap.SignDate = DateTime.Now;
                sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
                sap.Reason = "";
                sap.Contact = oCE2Config.FirmaContacto;
                sap.Location = oCE2Config.FirmaLocalizacion;
                // Texto del motivo
                if (bEstampa)
                {
                    sap.Reason = oCE2Config.FirmaRazon;
                }
                sap.Acro6Layers = true;
                sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
                AldeVex.CEv2.Trazados.Trazar.Info("Sellado en hasdocumento: " + iTipoSellado.ToString("#"));
                if (bEstampa)
                {
                    // Estampar y añadir etiqueta de texto a las páginas
                    AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
                    oEstampacion.EstamparNuevo(stamper, enumSelloOrganizacion, sCodigoExpediente, dFecha, sOwnerPasswordEntrada, sCVE, dFechaCVE, iTipoSellado, bConDiligencia, sCodigoExpedienteMod, dFechaMod);
                }

                return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
            }
            catch (Exception ex)
            {
                if (stamper != null)
                    Remove(sRutaDocumentoEntrada);
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
        /// </summary>
        /// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
        /// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
        /// <param name="oCert">Certificados (cadena de confianza)</param>
        /// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
        /// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
        /// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
        /// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
        /// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
        /// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumentoSelloSoporteOriginal(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, string sCodigoExpediente, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal, String sCVE, DateTime dFechaCVE, String sCodigoTP, String sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
				stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
				sap.Reason = "";
				sap.Contact = oCE2Config.FirmaContacto;
				sap.Location = oCE2Config.FirmaLocalizacion;
				// Estampar
				if (bEstampa)
				{
					sap.Reason = oCE2Config.FirmaRazon;
				}
				sap.Acro6Layers = true;
				sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
				if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.EstamparSelloSoporteOriginalLibros(stamper, stamper.Reader, enumSelloOrganizacion, sCodigoExpediente, sOwnerPasswordEntrada, sCVE, dFechaCVE, sCodigoTP, sTextoCodigoQR, iNumPaginasPortada, iNumCopiasPorPagina);
				}

				return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
            finally
            {
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="iIdSello">Identificador del sello por organización</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, int iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
                stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
				sap.Reason = oCE2Config.FirmaRazon;
				sap.Contact = oCE2Config.FirmaContacto;
				sap.Location = oCE2Config.FirmaLocalizacion;
				sap.Acro6Layers = true;
                sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
				if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);
				}

				return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="iIdSello">Identificador del sello por organización</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <param name="sRazonFirma">Razón si hay firma visible</param>
		/// <param name="sLocalizacion">Localización si hay firma visible</param>
		/// <param name="coordsFirmaVisible">Rectángulo + página + nombre firma</param>
		/// <param name="sRutaLogoAcrobat">Logo para Acrobat6+</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumento(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, int iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal, string sRazonFirma, string sLocalizacion, int[] coordsFirmaVisible, string sRutaLogoAcrobat)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				//ponemos los metada de tipo software  de firma
				
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
                stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
				// Texto del motivo
				if (sRazonFirma.Length > 0)
				{
					sap.Reason = sRazonFirma;
				}
				else
				{
					sap.Reason = oCE2Config.FirmaRazon;
				}
				// Texto de la localización
				if (sLocalizacion.Length > 0)
				{
					sap.Location = sLocalizacion;
				}
				else
				{
					sap.Location = oCE2Config.FirmaLocalizacion;
				}
				sap.Contact = oCE2Config.FirmaContacto;

				Rectangle rSituacion = new Rectangle(coordsFirmaVisible[0], coordsFirmaVisible[1]);
				rSituacion.Left = coordsFirmaVisible[2];
				rSituacion.Right = coordsFirmaVisible[3];
				rSituacion.Top = coordsFirmaVisible[4];
				rSituacion.Bottom = coordsFirmaVisible[5];
				sap.SetVisibleSignature(rSituacion, coordsFirmaVisible[6], null);

				sap.Acro6Layers = true;
				// Logo para Acrobat6+
				Image logoAcrobat = Image.GetInstance(Path.Combine(Environment.CurrentDirectory, sRutaLogoAcrobat));
				sap.Image = logoAcrobat;
				// Poco importa el Graphic, ya que que el Acrobat6+ lo situará solo.
                sap.Render = PdfSignatureAppearance.SignatureRender.Description;
				if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);
				}

				return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}			
		}


		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="cn">Nombre del firmante</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="iIdSello">Identificador del sello por organización</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumento_v2(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string cn, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, int iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
				stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new AldeVex.CEv2.Protecciones.Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;

				sap.SignDate = DateTime.Now;
				sap.Reason = oCE2Config.FirmaRazon;
				sap.Contact = oCE2Config.FirmaContacto;
				sap.Location = oCE2Config.FirmaLocalizacion;
				sap.Acro6Layers = true;
                sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;

				if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);
				}

				return CalcularHashDocumento_v2(sap, sRutaDocumentoEntrada, cn, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}			
		}

		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="iIdSello">Identificador del sello por organización</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumento_v3(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, int iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
                stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.SelfSigned);
				sap.Reason = oCE2Config.FirmaRazon;
				sap.Contact = oCE2Config.FirmaContacto;
				sap.Location = oCE2Config.FirmaLocalizacion;
				sap.Acro6Layers = true;
                sap.Render = PdfSignatureAppearance.SignatureRender.NameAndDescription;
                if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);
				}

				return CalcularHashDocumento_v3(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Obtiene el hash del documento firmado y otro para poder incruzar con el teminal @firma
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento de entrada</param>
		/// <param name="sRutaDocumentoSalida">Ruta del documento de salida</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="sOwnerPasswordEntrada">Clave propietario del documento de entrada</param>
		/// <param name="bEstampa">Si el documento se sella o no</param>
        /// <param name="bProtege">Si el documento se protege o no</param>
        /// <param name="enumSelloOrganizacion">Organización que estampa el documento</param>
        /// <param name="iIdSello">Identificador del sello por organización</param>
        /// <param name="sCodigoExpediente">Código del expediente relacionado con el documento</param>
		/// <param name="dFecha">Fecha de presentación</param>
		/// <param name="sOwnerPasswordSalida">Clave propietario del documento de salida</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <param name="sRutaDocumentoSalidaOriginal">Ruta del documento de salida sin sellar</param>
		/// <param name="sRazonFirma">Razón si hay firma visible</param>
		/// <param name="sLocalizacion">Localización si hay firma visible</param>
		/// <param name="r">Rectangulo con la situación de la firma visible</param>
		/// <param name="sRutaLogoAcrobat">Logo para Acrobat6+</param>
		/// <returns>Hash para firmar del documento en formato RFC3852</returns>
		public static byte[] ObtenerHashDocumento_v4(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, X509Certificate[] oCert, string sOwnerPasswordEntrada, bool bEstampa, bool bProtege, SelloOrganizacion enumSelloOrganizacion, int iIdSello, string sCodigoExpediente, DateTime dFecha, string sOwnerPasswordSalida, CE2Config oCE2Config, string sRutaDocumentoSalidaOriginal, string sRazonFirma, string sLocalizacion, Rectangle r, string sRutaLogoAcrobat)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
			try
			{
				// Meter el documento en la cola de sellado
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Add(sRutaDocumentoEntrada, sRutaDocumentoSalida, sOwnerPasswordEntrada, bProtege, sRutaDocumentoSalidaOriginal);
				
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				stamper.MoreInfo = oCE2Config.getMetaData();
                stamper.XmpMetadata = oCE2Config.getStreamedMetaData();
				
				// Proteger
				if (bProtege)
				{
					AldeVex.CEv2.Protecciones.Proteccion oProteccion = new Proteccion(oCE2Config);
					oProteccion.Proteger(stamper, sOwnerPasswordSalida);
				}

				PdfSignatureAppearance sap = stamper.SignatureAppearance;
				sap.SignDate = DateTime.Now;
				sap.SetCrypto(null, oCert, null, PdfSignatureAppearance.WincerSigned);
				// Texto del motivo
				if (sRazonFirma.Length > 0)
				{
					sap.Reason = sRazonFirma;
				}
				else
				{
					sap.Reason = oCE2Config.FirmaRazon;
				}
				// Texto de la localización
				if (sLocalizacion.Length > 0)
				{
					sap.Location = sLocalizacion;
				}
				else
				{
					sap.Location = oCE2Config.FirmaLocalizacion;
				}
				sap.Contact = oCE2Config.FirmaContacto;
				sap.SetVisibleSignature(r, 1, null);
				sap.Acro6Layers = true;
				// Logo para Acrobat6+
				Image logoAcrobat = Image.GetInstance(sRutaLogoAcrobat);
				sap.Image = logoAcrobat;
				// Poco importa el Graphic, ya que que el Acrobat6+ lo situará solo
                sap.Render = PdfSignatureAppearance.SignatureRender.Description;
                if (bEstampa)
				{
					AldeVex.CEv2.Estampaciones.Estampacion oEstampacion = new Estampacion(oCE2Config);
					oEstampacion.Estampar(stamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);
				}

				return CalcularHashDocumento(sap, sRutaDocumentoEntrada, oCert, oCE2Config);
			}
			catch (Exception ex)
			{
				if (stamper != null)
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}			
		}

		/// <summary>
		/// Firma el documento PDF con los datos de hash prefijado
		/// </summary>
		/// <param name="sRutaDocumento">Ruta del documento a firmar</param>
		/// <param name="oHashSigned">Array de bytes con la firma</param>
		/// <returns>Si la operación se desarrolló correctamente</returns>
		public static bool FirmarPdf(string sRutaDocumento, byte[] oHashSigned)
		{			
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			PdfStamper stamper = null;
            PdfSignatureAppearance sap = null;
            try
			{
				if (!Contains(sRutaDocumento))
				{
					throw new Exception(Resources.ERROR_FILE_NOT_QUEUED);
				}

				// Obtener bloque de la cola
				AldeVex.CEv2.Misc.ElementoEncolado oElementoEncolado = Retrieve(sRutaDocumento);
				// Obtener stamper
				stamper = oElementoEncolado.Stamper;
				// Obtener parámetros necesarios
				sap = stamper.SignatureAppearance;

				// Reservar almacenamiento para la firma
				int iSize = 8192;
				byte[] ba = new byte[iSize];
				PdfDictionary dic2 = new PdfDictionary();
				// Copiar en el array la firma resultante
				Array.Copy(oHashSigned, 0, ba, 0, oHashSigned.Length);
				// Guardar la firma en el Stamper
				dic2.Put(PdfName.Contents, new PdfString(ba).SetHexWriting(true));
				// Cerrar paso de firma
				sap.Close(dic2);
				// iTextSharp.LGPLv2.Core leaves the output stream open; free the temporary for the commit.
				oElementoEncolado.CerrarTemporal();

				return true;
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				try
				{
					stamper.Reader.Close();
				}
				catch {}
				try
				{
					stamper.Writer.Close();
				}
				catch {}
				try
				{
					stamper.Close();
				}
				catch {}
                Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Firma el documento PDF con los datos de hash prefijado
		/// </summary>
		/// <param name="sRutaDocumentoEntrada">Ruta del documento a firmar</param>
		/// <param name="oHashToSign">array de bytes con el hash</param>
		/// <param name="oCert">Certificado X509 que firma generado con sello de tiempo</param>
		/// <param name="bUsarHoraLocal">Si se usa la hora local en lugar del sello de tiempo</param>
		/// <returns>Array de bytes con la firma</returns>
		public static byte[] FirmaHash(string sRutaDocumentoEntrada, byte[] oHashToSign, X509Certificate2 oCert, bool bUsarHoraLocal)
		{
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				//Sign the message
				ContentInfo contentInfo = new ContentInfo(oHashToSign);
				SignedCms signedCms = new SignedCms(contentInfo, true);

				CmsSigner cmsSigner = new CmsSigner(oCert);
				cmsSigner.IncludeOption = X509IncludeOption.EndCertOnly;
#pragma warning disable 0618
				signedCms.ComputeSignature(cmsSigner, false);
#pragma warning restore 0618
				if (!bUsarHoraLocal)
				{
					try
					{
						return TimeStampTokenService.InsertTimeStamp(signedCms.Encode());
					}
					catch (Exception ex)
					{
						Trazar.Error(ex);
						return signedCms.Encode();
					}
				}
				else
				{
					return signedCms.Encode();
				}
			}
			catch (Exception ex)
			{
				if (Contains(sRutaDocumentoEntrada))
					Remove(sRutaDocumentoEntrada);
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Calcula el hash del documento que habría que firmar
		/// </summary>
		/// <param name="sap">Firma</param>
		/// <param name="sRutaArchivo">Ruta del documento</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <returns>Bytes del rango del documento a firmar</returns>
		private static byte[] CalcularHashDocumento(PdfSignatureAppearance sap, string sRutaArchivo, X509Certificate[] oCert, CE2Config oCE2Config)
		{	
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				int iFirmaDigitalSize = 8192;
			
				PdfSignature dic = new PdfSignature(PdfName.AdobePpklite, PdfName.AdbePkcs7Detached);

                dic.Date = new PdfDate(sap.SignDate);
                dic.Name = PdfPKCS7.GetSubjectFields(oCert[0]).GetField("CN");
				if (sap.Reason != null)
					dic.Reason = sap.Reason;
				if (sap.Location != null)
					dic.Location = sap.Location;
				sap.CryptoDictionary = dic;
				System.util.INullValueDictionary<PdfName, int> exc = new System.util.NullValueDictionary<PdfName, int>();
				//reserve room for the signature
				exc[PdfName.Contents] = iFirmaDigitalSize * 2 + 2;
				sap.PreClose(exc);

				Stream messageStream = sap.RangeStream;
				//Guardar contenido en un array de Bytes
				MemoryStream indatos = new MemoryStream();
				int i = 0;
				byte[] baBuffer = new byte[iFirmaDigitalSize];
				while ((i = messageStream.Read(baBuffer, 0, iFirmaDigitalSize)) > 0)
				{
					indatos.Write(baBuffer, 0, i);
				}

				return indatos.ToArray();
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Calcula el hash del documento que habría que firmar
		/// </summary>
		/// <param name="sap">Firma</param>
		/// <param name="sRutaArchivo">Ruta del documento</param>
		/// <param name="cn">Nombre del firmante</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <returns>Hash SHA1 del rango del documento a firmar</returns>
		private static byte[] CalcularHashDocumento_v2(PdfSignatureAppearance sap, string sRutaArchivo, String cn, CE2Config oCE2Config)
		{	
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				int iFirmaDigitalSize = 8192;
			
				PdfSignature dic = new PdfSignature(PdfName.AdobePpklite, PdfName.AdbePkcs7Detached);

                dic.Date = new PdfDate(sap.SignDate);
                dic.Name = cn;
				if (sap.Reason != null)
					dic.Reason = sap.Reason;
				if (sap.Location != null)
					dic.Location = sap.Location;
				sap.CryptoDictionary = dic;
				System.util.INullValueDictionary<PdfName, int> exc = new System.util.NullValueDictionary<PdfName, int>();
				//reserve room for the signature
				exc[PdfName.Contents] = iFirmaDigitalSize * 2 + 2;
				sap.PreClose(exc);

				Stream messageStream = sap.RangeStream;
				//Guardar contenido en un array de Bytes
				MemoryStream indatos = new MemoryStream();
				int i = 0;
				byte[] baBuffer = new byte[iFirmaDigitalSize];
				while ((i = messageStream.Read(baBuffer, 0, iFirmaDigitalSize)) > 0)
				{
					indatos.Write(baBuffer, 0, i);
				}

				SHA1 sha = new SHA1CryptoServiceProvider();
				return sha.ComputeHash(indatos.ToArray());
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Calcula el hash del documento que habría que firmar
		/// </summary>
		/// <param name="sap">Firma</param>
		/// <param name="sRutaArchivo">Ruta del documento</param>
		/// <param name="oCert">Certificados (cadena de confianza)</param>
		/// <param name="oCE2Config">Datos de configuracion y directorios de trabajo</param>
		/// <returns>Hash SHA1 del rango del documento a firmar</returns>
		private static byte[] CalcularHashDocumento_v3(PdfSignatureAppearance sap, string sRutaArchivo, X509Certificate[] oCert, CE2Config oCE2Config)
		{	
			Trazar.InicioProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			try
			{
				int iSize = 8192;
			
				PdfSignature dic = new PdfSignature(PdfName.AdobePpklite, new PdfName("adbe.pkcs7.detached"));

                dic.Date = new PdfDate(sap.SignDate);
                dic.Name = PdfPKCS7.GetSubjectFields(oCert[0]).GetField("CN");
				if (sap.Reason != null)
					dic.Reason = sap.Reason;
				if (sap.Location != null)
					dic.Location = sap.Location;
				sap.CryptoDictionary = dic;
				System.util.INullValueDictionary<PdfName, int> exc = new System.util.NullValueDictionary<PdfName, int>();
				//reserve room for the signature
				exc[PdfName.Contents] = iSize * 2 + 2;
				sap.PreClose(exc);

				Stream messageStream = sap.RangeStream;
				//Guardar contenido en un array de Bytes
				MemoryStream indatos = new MemoryStream();
				int i = 0;
				byte[] baBuffer = new byte[iSize];
				while ((i = messageStream.Read(baBuffer, 0, iSize)) > 0)
				{
					indatos.Write(baBuffer, 0, i);
				}

				//Se calcula Hash
				SHA1 sha = new SHA1CryptoServiceProvider();
				return sha.ComputeHash(indatos.ToArray());
			}
			catch (Exception ex)
			{
				Trazar.Error(ex);
				throw ex;
			}
			finally
			{
				Trazar.FinProceso(typeof(FirmaDigital).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
			}
		}
    }
}
