/*
 * Looks up signing certificates in the current user's Windows stores, reads or removes the
 * signatures of PDF files with iTextSharp, and checks certificate status against an OCSP responder
 * with Bouncy Castle. The OCSP path runs as follows: ObtenerCA or GetUrlOcsp finds the responder
 * URL, generateOCSPRequest builds a request with a nonce, and the request is posted over HTTP.
 * VerificarFirmaOCSP and RespuestaCorresponde must both accept the response before its status is
 * mapped to a TipoRespuestaOCSP value. ExtractChain turns .NET certificates into Bouncy Castle
 * ones wherever the Bouncy Castle API needs them. Most methods log entry and exit through Trazar,
 * log any exception and rethrow it.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using AldeVex.CEv2.Misc;
using iTextSharp.text.pdf;
using Org.BouncyCastle.Utilities.Date;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.Ocsp;
using System.IO;
using PdfPKCS7 = iTextSharp.text.pdf.PdfPkcs7;


namespace AldeVex.CEv2.Certificaciones
{
    /// <summary>
    /// A static helper with no fields. Each method works only on its arguments, the certificate
    /// stores, the PDF files or the responder, so its methods can be called in any order.
    /// </summary>
    internal static class Certificado
    {

        /// <summary>
        /// Convierte el certificado a un certificado de Bouncy Castle
        /// </summary>
        /// <param name="cert"></param>
        public static Org.BouncyCastle.X509.X509Certificate[] ExtractChain(System.Security.Cryptography.X509Certificates.X509Certificate cert)
        {
            // The entry log is paired with FinProceso in the finally block, so an exit entry is
            // written even when parsing fails.
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);     
            try
            {
                // Parses the DER bytes of the .NET certificate into a Bouncy Castle certificate
                // and returns an array holding only that one certificate. No issuer certificates
                // are added, so callers take element 0 to get the converted certificate itself.
                return new Org.BouncyCastle.X509.X509Certificate[]{
                        new Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(cert.GetRawCertData())
                };
            }
            catch (Exception ex)
            {
                // The error is logged and then rethrown, so callers still receive the exception;
                // every method below with a catch block works the same way.
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        #region Métodos públicos

        public static System.Security.Cryptography.X509Certificates.X509Certificate2 ObtenerCertificado(string sEntidadCertificadora, string sClave, TipoClaveCertificado enumTipoClaveCertificado)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 

            X509Store store = null;

            try
            {
                // Only the current user's personal store is searched, opened with the highest
                // access the user is allowed, so certificates held in the machine store are never
                // found.
                store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.MaxAllowed);
        
                foreach (X509Certificate2 c in store.Certificates)
                {
                    // A certificate with no associated private key is skipped, so a certificate is
                    // returned only if the user holds its private key.
                    if (!c.HasPrivateKey) continue;

                    // The issuer must contain sEntidadCertificadora, ignoring case. Then either
                    // the hex serial string must equal the key with spaces removed and upper-cased
                    // ("1a 2b 3c" becomes "1A2B3C"), or the DNI check must succeed. The first
                    // match in store enumeration order wins.
                    if (c.IssuerName.Name.ToUpper().Contains(sEntidadCertificadora.ToUpper()) && 
                        ((enumTipoClaveCertificado == TipoClaveCertificado.NumeroSerie && c.SerialNumber.ToUpper() == sClave.Replace(" ", "").ToUpper()) ||
                        (enumTipoClaveCertificado == TipoClaveCertificado.DNI && ComprobarCertificadoDNI(c, sClave))))
                    {
                        return c;
                    }
                }

                store.Close();

                // Null means that no certificate with a private key matched. The finally block
                // still runs after this return.
                return null;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                // This runs on every exit, including the early return of a match, so the store is
                // closed whether or not a certificate was found.
                store.Close();
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            }
        }

        internal static X509Certificate2 ObtenerCertificadoRoot(string sNombreEntidad)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            X509Store store = null;

            try
            {
                // This searches the current user's intermediate CA store, not the root store.
                store = new X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser);
                store.Open(OpenFlags.MaxAllowed);

                foreach (X509Certificate2 c in store.Certificates)
                {
                    // The first certificate whose subject contains sNombreEntidad is returned.
                    // This comparison is case-sensitive, unlike the issuer match in
                    // ObtenerCertificado; null comes back when nothing matches.
                    if (c.SubjectName.Name.Contains(sNombreEntidad))
                    {
                        return c;
                    }
                }

                return null;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                store.Close();
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            }
        }
	    
        #endregion /*Métodos públicos*/

        #region Métodos privados
        /// <summary>
        /// Metodo que comprueba si el certificado corresponde a un certificado DNI
        /// </summary>
        private static bool ComprobarCertificadoDNI(X509Certificate2 oCert, string sDni)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            try
            {
                // Candidates come from both the serial-number string and the subject string. The
                // result is the concatenation of whatever Misc.Utils.BuscarDNI returns for each,
                // so duplicates do no harm to the Contains test.
                List<string> lsDnis = new List<string>();

                lsDnis.AddRange(Misc.Utils.BuscarDNI(oCert.SerialNumber));
                lsDnis.AddRange(Misc.Utils.BuscarDNI(oCert.Subject));

                // The caller's value is normalised by removing hyphens and dots and trimming, so
                // "12.345.678-Z" is compared as "12345678Z".
                sDni = sDni.Replace("-", "");
                sDni = sDni.Replace(".", "");
                sDni = sDni.Trim();

                // This is an exact, case-sensitive membership test. If BuscarDNI finds nothing in
                // either string, the result is false.
                return lsDnis.Contains(sDni);
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            }
        }


        /// <summary>
        /// Metodo que comprueba si el certificado corresponde a un certificado DNI
        /// </summary>
        private static bool ComprobarCertificadoDNI(Org.BouncyCastle.X509.X509Certificate oCert, string sDni)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            try
            {
                List<string> lsDnis = new List<string>();

                // In this overload the serial is rendered with BigInteger.ToString(), which is
                // decimal, while the .NET overload reads the hex serial string. The subject is
                // taken from the SubjectDN text. BorrarFirmasCertificado uses this overload for
                // certificates taken out of PDF signatures.
                lsDnis.AddRange(Misc.Utils.BuscarDNI(oCert.SerialNumber.ToString()));
                lsDnis.AddRange(Misc.Utils.BuscarDNI(oCert.SubjectDN.ToString()));

                sDni = sDni.Replace("-", "");
                sDni = sDni.Replace(".", "");
                sDni = sDni.Trim();

                return lsDnis.Contains(sDni);
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name); 
            }
        }
        #endregion /*Métodos privados*/

        /// <summary>
        /// Función para obtener las firmas del certificado
        /// </summary>
        public static System.Collections.ArrayList ObtenerFirmasCertificado(string sRutaDocumento, ref bool bExisteFirmaNoEvaluable)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                // The PDF is opened without a password.
                PdfReader reader = new PdfReader(sRutaDocumento);
                AcroFields af = reader.AcroFields;
                // The names of the AcroForm fields that carry a signature are visited in the order
                // iTextSharp returns them.
                IList<string> names = af.GetSignatureNames();
                System.Collections.ArrayList certificados = new System.Collections.ArrayList();

                foreach (string name in names)
                {
                    PdfPKCS7 pk = null;

                    try
                    {
                        // VerifySignature builds the PKCS#7 object for the field. Its integrity
                        // result is not consulted here; only the signing certificate is taken from
                        // it.
                        pk = af.VerifySignature(name);
                    }
                    catch
                    {   //Aqui puede estar el problema de que tengo un documento con sustitutes y no me lo puede evaluar.
                        // The flag is only ever set to true and never cleared, so the caller
                        // decides its starting value and it records whether any signature failed.
                        bExisteFirmaNoEvaluable = true;
                    }

                    // A signature that could not be evaluated ends the loop. Signatures after it
                    // are not collected, but the certificates gathered before it are still
                    // returned.
                    if (pk == null) break;

                    Org.BouncyCastle.X509.X509Certificate[] aaa = pk.Certificates;
                    // Only the signer's own certificate is stored, one entry per signature, in
                    // field order.
                    certificados.Add(pk.SigningCertificate);
                }

                // An empty result is returned as null, not as an empty list, so callers must test
                // for null.
                if (certificados.Count > 0)
                {
                    return certificados;
                }
                else
                {
                    return null;
                }
            }

            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {


                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// overload de la funcion para cuando se le ha de añadir ademas la fecha de firma
        /// </summary>
        public static bool ObtenerFirmasCertificado(string sRutaDocumento, ref bool bExisteFirmaNoEvaluable, ref System.Collections.ArrayList certificados, ref System.Collections.ArrayList fechasFirmas)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                PdfReader reader = new PdfReader(sRutaDocumento);
                AcroFields af = reader.AcroFields;
                IList<string> names = af.GetSignatureNames();
                // The ref lists are replaced by new instances, so any lists the caller passed in
                // are dropped. After the loop, certificados[k] and fechasFirmas[k] describe the
                // same signature.
                certificados = new System.Collections.ArrayList();
                fechasFirmas = new System.Collections.ArrayList();

                foreach (string name in names)
                {
                    PdfPKCS7 pk = null;

                    try
                    {
                        pk = af.VerifySignature(name);
                    }
                    catch
                    {   //Aqui puede estar el problema de que tengo un documento con sustitutes y no me lo puede evaluar.
                        bExisteFirmaNoEvaluable = true;
                    }

                    if (pk == null) break;

                    certificados.Add(pk.SigningCertificate);
                    // The signing time recorded in the signature is boxed into the list next to
                    // its certificate.
                    fechasFirmas.Add(pk.SignDate);
                }

                // This is true exactly when at least one signature was read before the loop ended
                // or ran out.
                if (certificados.Count > 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Función para borrar las firmas
        /// </summary>
        public static bool BorrarFirmasCertificado(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPasswordEntrada)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                // Passing null for both the issuer and the key selects the branch of the overload
                // that removes every signature field without inspecting certificates.
                return BorrarFirmasCertificado(sRutaDocumentoEntrada, sRutaDocumentoSalida, null, null, TipoClaveCertificado.NumeroSerie, sOwnerPasswordEntrada);
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// FUnción para borrar las firmas
        /// </summary>
        public static bool BorrarFirmasCertificado(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sEntidadCertificadora, string sClave, TipoClaveCertificado enumTipoClave, string sOwnerPasswordEntrada)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            PdfReader reader = null;
            FileStream fos = null;
            PdfStamper stamper = null;
            
            try
            {
                // The output file is created, or truncated if it already exists, before the input
                // PDF is opened.
                fos = new FileStream(sRutaDocumentoSalida, FileMode.Create, FileAccess.Write);

                if (sOwnerPasswordEntrada != null)
                {
                    // The owner password is turned into bytes with ASCII encoding before it is
                    // handed to PdfReader.
                    reader = new PdfReader(sRutaDocumentoEntrada, System.Text.Encoding.ASCII.GetBytes(sOwnerPasswordEntrada));
                }
                else
                {
                    reader = new PdfReader(sRutaDocumentoEntrada);
                }

                // The stamper writes the modified copy to fos when it is closed in the finally
                // block; field removals reach the output file only at that point.
                stamper = new PdfStamper(reader, fos);
                AcroFields af = stamper.AcroFields;
                IList<string> names = af.GetSignatureNames();
                System.Collections.ArrayList certificados = new System.Collections.ArrayList();

                foreach (string name in names)
                {
                    // Unlike ObtenerFirmasCertificado, a verification failure here is not caught.
                    // It propagates to the catch block and ends the whole operation.
                    PdfPKCS7 pk = af.VerifySignature(name);

                    // A null result ends the loop, leaving the later signature fields in the
                    // output.
                    if (pk == null) break;

                    // With no criteria given, each signature field is removed without looking at
                    // its certificates.
                    if (sClave == null && sEntidadCertificadora == null)
                    {
                        af.RemoveField(name);
                        continue;
                    }

                    Org.BouncyCastle.X509.X509Certificate[] aaa = pk.Certificates;

                    // Every certificate carried in the signature is tested, not only the signer's.
                    // The field is removed on the first match, and the inner loop stops so the
                    // field is not removed twice.
                    foreach (Org.BouncyCastle.X509.X509Certificate oCert in aaa)
                    {
                        // The serial is rendered as lowercase hex without leading zeros and then
                        // upper-cased, so serial 2748 becomes "abc" and then "ABC". The DNI branch
                        // uses the Bouncy Castle overload of ComprobarCertificadoDNI.
                        if (oCert.IssuerDN.ToString().ToUpper().Contains(sEntidadCertificadora.ToUpper()) &&
                         ((enumTipoClave == TipoClaveCertificado.NumeroSerie && oCert.SerialNumber.ToString(16).ToUpper() == sClave.Replace(" ", "").ToUpper()) ||
                         (enumTipoClave == TipoClaveCertificado.DNI && ComprobarCertificadoDNI(oCert, sClave))))
                        {
                            af.RemoveField(name);
                            break;
                        }
                    }
                }

                // True is returned whenever no exception occurred, whether or not any field was
                // removed.
                return true;
            }

            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                // Each close is wrapped separately, so a null or failing object does not stop the
                // others and does not replace an exception already in flight. Closing the stamper
                // is the step that writes the output PDF.
                try { reader.Close(); }
                catch { }

                try { stamper.Close(); }
                catch { }

                try { fos.Close(); }
                catch { }

                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        #region Metodos de Comprobación del certificado
        /// <summary>
        /// generamos la OCSP Request necesaria para obtener la respuesta OCSP
        /// </summary>
        /// <param name="issuerCert">
        /// Necesitamos el certificado de la entidad certificadora 
        /// </param>
        /// <param name="serialNumber">
        /// EL número de serie del certificado a comprobar
        /// </param>
        private static OcspReq generateOCSPRequest(X509Certificate issuerCert, Org.BouncyCastle.Math.BigInteger serialNumber)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                //Generamos el Certificado ID para la entidad pasada y el certficado pasado
                CertificateID id = new CertificateID(CertificateID.HashSha1, ExtractChain(issuerCert)[0], serialNumber);

                //Creamos la request para OCSP
                OcspReqGenerator gen = new OcspReqGenerator();

                //añadimos el numero de serie sobre el cual se comprobara el CertificateID
                gen.AddRequest(id);

                //Creamos un nuevo numero de nonce
                Org.BouncyCastle.Math.BigInteger nonce = Org.BouncyCastle.Math.BigInteger.ValueOf(DateTime.Now.Millisecond);

                // The nonce is the millisecond component of the local clock, so it lies between 0
                // and 999. ToByteArray gives its big-endian two's-complement bytes, so 300 becomes
                // 0x01 0x2C.
                List<Org.BouncyCastle.Asn1.DerObjectIdentifier> lstr = new List<Org.BouncyCastle.Asn1.DerObjectIdentifier>();
                List<Org.BouncyCastle.Asn1.X509.X509Extension> lstv = new List<Org.BouncyCastle.Asn1.X509.X509Extension>();

                // The two lists are parallel: the nonce OID at index 0 pairs with the extension
                // value at index 0. The extension is marked non-critical.
                lstr.Add(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce);
                lstv.Add(new Org.BouncyCastle.Asn1.X509.X509Extension(false, new Org.BouncyCastle.Asn1.DerOctetString(nonce.ToByteArray())));

                //añadimos el nonce a el request
                gen.SetRequestExtensions(new Org.BouncyCastle.Asn1.X509.X509Extensions(lstr, lstv));

                // The request is unsigned. It holds one CertID, made of SHA-1 hashes of the
                // issuer's name and key plus the serial, along with the nonce extension;
                // RespuestaCorresponde later compares both against the response.
                return gen.Generate();
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// generamos la OCSP Request necesaria para obtener la respuesta OCSP
        /// </summary>
        /// <param name="issuerCert">
        /// Necesitamos el certificado de la entidad certificadora 
        /// </param>
        /// <param name="serialNumber">
        /// Este metodo esta hecho para poder validar en la respuesta OCSP la fecha de certificación que se te pasa.
        /// por eso necesitamos el certificado al que hacer la comprobación 
        /// EL número de serie del certificado a comprobar
        /// </param>
        private static OcspReq generateOCSPRequest(X509Certificate issuerCert, X509Certificate signerCert, Org.BouncyCastle.Math.BigInteger serialNumber, DateTime dFechaCertificacion, string sCa)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                //Generamos el Certificado ID para la entidad pasada y el certficado pasado
                CertificateID id = new CertificateID(CertificateID.HashSha1, ExtractChain(issuerCert)[0], serialNumber);

                //Creamos la request para OCSP
                OcspReqGenerator gen = new OcspReqGenerator();

                //añadimos el numero de serie sobre el cual se comprobara el CertificateID
                gen.AddRequest(id);

                //Creamos un nuevo numero de nonce
                Org.BouncyCastle.Math.BigInteger nonce = Org.BouncyCastle.Math.BigInteger.ValueOf(dFechaCertificacion.Ticks);

                // Here the nonce is the tick count of dFechaCertificacion, so it is fixed by the
                // certification date rather than the clock. Two requests for the same date carry
                // the same nonce, and RespuestaCorresponde still compares each response with its
                // own request.
                List<Org.BouncyCastle.Asn1.DerObjectIdentifier> lstr = new List<Org.BouncyCastle.Asn1.DerObjectIdentifier>();
                List<Org.BouncyCastle.Asn1.X509.X509Extension> lstv = new List<Org.BouncyCastle.Asn1.X509.X509Extension>();

                lstr.Add(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce);
                lstv.Add(new Org.BouncyCastle.Asn1.X509.X509Extension(false, new Org.BouncyCastle.Asn1.DerOctetString(nonce.ToByteArray())));

                //añadimos el nonce a el request
                gen.SetRequestExtensions(new Org.BouncyCastle.Asn1.X509.X509Extensions(lstr, lstv));

                // The request has the same structure as in the other overload. Only the nonce
                // source differs; signerCert and sCa do not enter the request.
                return gen.Generate();

            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }

        }

        /// <summary>
        /// Bouncy Castle Certificate to Key Converter
        /// </summary>
        /// <param name="privateKey">MS Private Key</param>
        /// <returns>Bouncy Castle Key</returns>
        public static AsymmetricKeyParameter TransformRSAPrivateKey(AsymmetricAlgorithm privateKey)
        {
            try
            {
                // The key is cast with as, so only RSACryptoServiceProvider keys can be converted.
                // ExportParameters(true) includes the private components and needs a key that
                // allows export.
                RSACryptoServiceProvider prov = privateKey as RSACryptoServiceProvider;
                RSAParameters parameters = prov.ExportParameters(true);

                // RSAParameters stores each value as unsigned big-endian bytes. The sign argument
                // 1 makes Bouncy Castle read them as positive magnitudes, so a single byte 0x80
                // becomes 128, not -128.
                return new RsaPrivateCrtKeyParameters(
                    new BigInteger(1, parameters.Modulus),
                    new BigInteger(1, parameters.Exponent),
                    new BigInteger(1, parameters.D),
                    new BigInteger(1, parameters.P),
                    new BigInteger(1, parameters.Q),
                    new BigInteger(1, parameters.DP),
                    new BigInteger(1, parameters.DQ),
                    new BigInteger(1, parameters.InverseQ));
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado de un certificado mediante el servidor OCSP
        /// </summary>
        public static TipoRespuestaOCSP ComprobarOCSP(System.Security.Cryptography.X509Certificates.X509Certificate cert, X509Certificate certInter, AldeVex.CEv2.Parametrizaciones.CE2Config config)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                // 1. Comprobar si esta caducado
                if (Convert.ToDateTime(cert.GetExpirationDateString()) <= DateTime.Now)
                {
                    // An expired certificate is reported as Caducado without contacting the
                    // responder. The expiry is formatted as a local-time string, parsed back with
                    // the current culture and compared with DateTime.Now.
                    return TipoRespuestaOCSP.Caducado;
                }

                // 2. Averiguar CA y url de OSCP
                string sCa = AldeVex.CEv2.Certificaciones.Certificado.ObtenerCA(cert);
                // In this overload the responder URL comes only from configuration, keyed by the
                // issuer name that ObtenerCA returns. A missing URL raises an exception instead of
                // returning a status.
                string sUrl = config.CertificadoUrlOSCP(sCa);

                if (sUrl == null || sUrl == string.Empty)
                {
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_CA_HAVENT_OCSP);
                }

                // 3.Generar la request OCSP
                OcspReq request = Certificado.generateOCSPRequest(certInter, ExtractChain(cert)[0].SerialNumber);
                
                // 4.Hacemos peticion al servidor oscp
                HttpWebRequest webRequest = (HttpWebRequest)System.Net.HttpWebRequest.Create(sUrl);
                // The body is the DER-encoded request. ContentLength must equal the number of
                // bytes written to the request stream.
                webRequest.ContentType = "application/ocsp-request";
                webRequest.Method = "POST";
                webRequest.ContentLength = request.GetEncoded().Length;
                // KeepAlive is false, so the connection is not kept for reuse after this single
                // exchange.
                webRequest.KeepAlive = false;

                using (Stream stream = webRequest.GetRequestStream())
                {
                    stream.Write(request.GetEncoded(), 0, request.GetEncoded().Length);
                }

                // 5.Recibimos respuesta
                using (HttpWebResponse context = (HttpWebResponse)webRequest.GetResponse())
                {
                    using (System.IO.Stream s = context.GetResponseStream())
                    {
                        using (System.IO.BufferedStream reader = new BufferedStream(s))
                        {
                            using (System.IO.BinaryReader i = new BinaryReader(reader))
                            {
                                // HttpWebRequest.GetResponse already throws a WebException for
                                // error status codes, so those go to the catch block. This test
                                // catches the remaining non-200 replies.
                                if (context.StatusCode != HttpStatusCode.OK)
                                {
                                    return TipoRespuestaOCSP.Desconocido;
                                }

                                // Leemos el resultado de la petición
                                byte[] responseData = i.ReadBytes((int)context.ContentLength);
                                // Exactly the number of bytes announced by the response header is
                                // read and parsed as an OCSP response.
                                Org.BouncyCastle.Ocsp.OcspResp response = new OcspResp(responseData);

                                // 6.Comprobamos respuesta
                                if (response.Status == 0)
                                {
                                    // Status 0 is the OCSP "successful" code; only then does the
                                    // response carry a basic response object to cast.
                                    Org.BouncyCastle.Ocsp.BasicOcspResp basic = (Org.BouncyCastle.Ocsp.BasicOcspResp)response.GetResponseObject();

                                    // The response is trusted only if the issuer's key, or a
                                    // responder certificate the issuer has delegated, verifies its
                                    // signature.
                                    if (basic != null && VerificarFirmaOCSP(basic, certInter))
                                    {
                                        Org.BouncyCastle.Ocsp.SingleResp[] responses = basic.Responses;

                                        // The response must hold exactly one answer, and that
                                        // answer must match the request's CertID and nonce and be
                                        // within its update times.
                                        if (responses.Length == 1 && RespuestaCorresponde(request, basic, responses[0]))
                                        {
                                            Org.BouncyCastle.Ocsp.SingleResp singleResp = responses[0];
                                            object status = singleResp.GetCertStatus();

                                            // Bouncy Castle represents a good status as null, so
                                            // this reference comparison catches it first. GetType
                                            // is then called only on non-null revoked or unknown
                                            // status objects.
                                            if (status == Org.BouncyCastle.Ocsp.CertificateStatus.Good)
                                            {
                                                return TipoRespuestaOCSP.Valido;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.RevokedStatus))
                                            {
                                                // In this overload a revocation counts whatever its
                                                // time, because the check is against the present
                                                // moment.
                                                return TipoRespuestaOCSP.Revocado;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.UnknownStatus))
                                            {
                                                return TipoRespuestaOCSP.Desconocido;
                                            }
                                        }
                                    }
                                }

                                // This is reached only when no status was returned; the using
                                // blocks dispose of the response in every case.
                                context.Close();
                            }
                        }
                    }
                }

                // This is reached for an unsuccessful OCSP status, a response failing signature
                // verification, an unexpected answer count, an answer for another certificate or
                // request or out of date, or an unrecognised status.
                return TipoRespuestaOCSP.Desconocido;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado de un certificado mediante el servidor OCSP
        /// </summary>
        public static TipoRespuestaOCSP ComprobarOCSP(System.Security.Cryptography.X509Certificates.X509Certificate cert, X509Certificate certInter, AldeVex.CEv2.Parametrizaciones.CE2Config config, DateTime dFechaCertificacion, ref byte[] respuestaOcsp)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                // The output is cleared first, so an early return or an exception leaves the
                // caller with null rather than a stale response.
                respuestaOcsp = null;

                // 1. Comprobar si esta caducado
                if (Convert.ToDateTime(cert.GetExpirationDateString()) <= dFechaCertificacion)
                {
                    // Expiry is judged against the certification date, not the present. A
                    // certificate that expires one day after dFechaCertificacion is therefore not
                    // Caducado, even if it has expired by now.
                    return TipoRespuestaOCSP.Caducado;
                }

                // 2. Averiguar CA y url de OSCP
                string sCa = AldeVex.CEv2.Certificaciones.Certificado.ObtenerCA(cert);

                string sUrl = "";
                // Only the exact issuer name "FNMT Clase 2 CA" takes its URL from configuration.
                // Every other CA uses the responder address published in the certificate itself,
                // found by GetUrlOcsp.
                if (sCa == "FNMT Clase 2 CA")
                {
                    sUrl = config.CertificadoUrlOSCP(sCa);
                }
                else
                {
                    sUrl = AldeVex.CEv2.Certificaciones.Certificado.GetUrlOcsp(cert);
                }

                if (sUrl == null || sUrl == string.Empty)
                {
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_CA_HAVENT_OCSP);
                }

                // 3.Generar la request OCSP
                OcspReq request = Certificado.generateOCSPRequest(certInter, cert, ExtractChain(cert)[0].SerialNumber, dFechaCertificacion, sCa);

                // 4.Hacemos peticion al servidor oscp
                HttpWebRequest webRequest = (HttpWebRequest)System.Net.HttpWebRequest.Create(sUrl);
                webRequest.ContentType = "application/ocsp-request";
                webRequest.Method = "POST";
                webRequest.ContentLength = request.GetEncoded().Length;
                webRequest.KeepAlive = false;

                using (Stream stream = webRequest.GetRequestStream())
                {
                    stream.Write(request.GetEncoded(), 0, request.GetEncoded().Length);
                }

                // 5.Recibimos respuesta
                using (HttpWebResponse context = (HttpWebResponse)webRequest.GetResponse())
                {
                    using (System.IO.Stream s = context.GetResponseStream())
                    {
                        using (System.IO.BufferedStream reader = new BufferedStream(s))
                        {
                            using (System.IO.BinaryReader i = new BinaryReader(reader))
                            {
                                if (context.StatusCode != HttpStatusCode.OK)
                                {
                                    return TipoRespuestaOCSP.Desconocido;
                                }

                                // Leemos el resultado de la petición
                                byte[] responseData = i.ReadBytes((int)context.ContentLength);
                                Org.BouncyCastle.Ocsp.OcspResp response = new OcspResp(responseData);


                                // 6.Comprobamos respuesta
                                if (response.Status == 0)
                                {
                                    Org.BouncyCastle.Ocsp.BasicOcspResp basic = (Org.BouncyCastle.Ocsp.BasicOcspResp)response.GetResponseObject();

                                    if (basic != null && VerificarFirmaOCSP(basic, certInter))
                                    {
                                        // The caller receives the full DER-encoded OCSP response,
                                        // not just its basic part, as soon as the signature has
                                        // been accepted.
                                        respuestaOcsp = response.GetEncoded();
                                        Org.BouncyCastle.Ocsp.SingleResp[] responses = basic.Responses;

                                        if (responses.Length == 1 && RespuestaCorresponde(request, basic, responses[0]))
                                        {
                                            Org.BouncyCastle.Ocsp.SingleResp singleResp = responses[0];
                                            object status = singleResp.GetCertStatus();

                                            if (status == Org.BouncyCastle.Ocsp.CertificateStatus.Good)
                                            {
                                                return TipoRespuestaOCSP.Valido;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.RevokedStatus))
                                            {
                                                Org.BouncyCastle.Ocsp.RevokedStatus revStatus = (Org.BouncyCastle.Ocsp.RevokedStatus)status;
                                                DateTime fechaRevoc = revStatus.RevocationTime;
                                                // A revocation dated after the certification date
                                                // still counts as valid for that date. If revocation
                                                // happened ten days after dFechaCertificacion,
                                                // Compare returns a positive value and the result is
                                                // Valido; a revocation on or before that date gives
                                                // Revocado.
                                                if (DateTime.Compare(fechaRevoc, dFechaCertificacion) > 0)
                                                    return TipoRespuestaOCSP.Valido;
                                                else
                                                    return TipoRespuestaOCSP.Revocado;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.UnknownStatus))
                                            {
                                                return TipoRespuestaOCSP.Desconocido;
                                            }
                                        }
                                    }
                                }

                                context.Close();
                            }
                        }
                    }
                }

                // This is reached for an unsuccessful OCSP status, an unverified signature, an
                // unexpected answer count or an answer for another certificate or request or out
                // of date. In those cases respuestaOcsp stays null unless verification passed.
                return TipoRespuestaOCSP.Desconocido;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba el estado de un certificado mediante el servidor OCSP
        /// </summary>
        public static TipoRespuestaOCSP ComprobarOCSP(string sNumeroSerie, string sCa, X509Certificate certInter, AldeVex.CEv2.Parametrizaciones.CE2Config config, DateTime dFechaFinValidez, DateTime dFechaCertificacion, ref byte[] respuestaOcsp)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                // The output is cleared first, so only a response whose signature was verified is
                // ever handed back.
                respuestaOcsp = null;

                // 1. Comprobar si esta caducado
                if (Convert.ToDateTime(dFechaFinValidez) <= dFechaCertificacion)
                {
                    // Convert.ToDateTime returns a DateTime argument unchanged, so this compares
                    // the caller's end-of-validity date with the certification date, as in the
                    // overload above.
                    return TipoRespuestaOCSP.Caducado;
                }

                // 2. Averiguar CA y url de OSCP
                string sUrl = "";
                // Here the URL always comes from configuration for the given CA name, because no
                // certificate is available to read it from.
                sUrl = config.CertificadoUrlOSCP(sCa);
              
                if (sUrl == null || sUrl == string.Empty)
                {
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_CA_HAVENT_OCSP);
                }

                // 3.Generar la request OCSP
                Org.BouncyCastle.Math.BigInteger hexSerialNumber = new Org.BouncyCastle.Math.BigInteger(sNumeroSerie, 16);
                // The serial string is parsed as hexadecimal, so "1A2B" becomes 6699. A string
                // that is not valid hex makes the constructor throw before any request is sent.
                OcspReq request = Certificado.generateOCSPRequest(certInter, hexSerialNumber);

                // 4.Hacemos peticion al servidor oscp
                HttpWebRequest webRequest = (HttpWebRequest)System.Net.HttpWebRequest.Create(sUrl);
                webRequest.ContentType = "application/ocsp-request";
                webRequest.Method = "POST";
                webRequest.ContentLength = request.GetEncoded().Length;
                webRequest.KeepAlive = false;

                using (Stream stream = webRequest.GetRequestStream())
                {
                    stream.Write(request.GetEncoded(), 0, request.GetEncoded().Length);
                }

                // 5.Recibimos respuesta
                using (HttpWebResponse context = (HttpWebResponse)webRequest.GetResponse())
                {
                    using (System.IO.Stream s = context.GetResponseStream())
                    {
                        using (System.IO.BufferedStream reader = new BufferedStream(s))
                        {
                            using (System.IO.BinaryReader i = new BinaryReader(reader))
                            {
                                if (context.StatusCode != HttpStatusCode.OK)
                                {
                                    return TipoRespuestaOCSP.Desconocido;
                                }

                                // Leemos el resultado de la petición
                                byte[] responseData = i.ReadBytes((int)context.ContentLength);
                                Org.BouncyCastle.Ocsp.OcspResp response = new OcspResp(responseData);


                                // 6.Comprobamos respuesta
                                if (response.Status == 0)
                                {
                                    Org.BouncyCastle.Ocsp.BasicOcspResp basic = (Org.BouncyCastle.Ocsp.BasicOcspResp)response.GetResponseObject();

                                    if (basic != null && VerificarFirmaOCSP(basic, certInter))
                                    {
                                        respuestaOcsp = response.GetEncoded();
                                        Org.BouncyCastle.Ocsp.SingleResp[] responses = basic.Responses;

                                        if (responses.Length == 1 && RespuestaCorresponde(request, basic, responses[0]))
                                        {
                                            Org.BouncyCastle.Ocsp.SingleResp singleResp = responses[0];
                                            object status = singleResp.GetCertStatus();

                                            if (status == Org.BouncyCastle.Ocsp.CertificateStatus.Good)
                                            {
                                                return TipoRespuestaOCSP.Valido;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.RevokedStatus))
                                            {
                                                Org.BouncyCastle.Ocsp.RevokedStatus revStatus = (Org.BouncyCastle.Ocsp.RevokedStatus)status;
                                                DateTime fechaRevoc = revStatus.RevocationTime;
                                                // As in the overload above, a revocation later than
                                                // dFechaCertificacion is reported as Valido, and one
                                                // on or before it as Revocado.
                                                if (DateTime.Compare(fechaRevoc, dFechaCertificacion) > 0)
                                                    return TipoRespuestaOCSP.Valido;
                                                else
                                                    return TipoRespuestaOCSP.Revocado;
                                            }
                                            else if (status.GetType() == typeof(Org.BouncyCastle.Ocsp.UnknownStatus))
                                            {
                                                return TipoRespuestaOCSP.Desconocido;
                                            }
                                        }
                                    }
                                }

                                context.Close();
                            }
                        }
                    }
                }

                // This is reached for an unsuccessful OCSP status, an unverified signature, an
                // unexpected answer count or an answer for another certificate or request or out
                // of date.
                return TipoRespuestaOCSP.Desconocido;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

       

        /// <summary>
        /// Saca la Ca(autentificadora o autoridad certificadora) emisora del certificado
        /// </summary>
        internal static string ObtenerCA(X509Certificate cert)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                string sCa = string.Empty;
                // The issuer string is split on commas. "CN=Name, O=Org, C=ES" gives "CN=Name", "
                // O=Org" and " C=ES", and the result is "Name".
                string[] aux = cert.Issuer.Split(',');

                foreach (string s in aux)
                {
                    // The first component that contains CN= or OU= wins, in the order the issuer
                    // string lists them, so an OU appearing before the CN is returned instead. An
                    // empty string comes back when neither appears.
                    if (s.Contains("CN="))
                    {
                        sCa = s.Replace("CN=", "").Trim();
                        break;
                    }
                    else if (s.Contains("OU="))
                    {
                        sCa = s.Replace("OU=", "").Trim();
                        break;
                    }
                }

                return sCa;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Saca la url del servidor OCSP de la extensión de acceso a la información de la entidad emisora del certificado
        /// </summary>
        internal static string GetUrlOcsp(X509Certificate cert)
        {
            AldeVex.CEv2.Trazados.Trazar.InicioProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            try
            {
                string urlOcsp = "";
                bool bFlagOcsp = false, bUrlEncontrada = false;
                System.Security.Cryptography.AsnEncodedData asndata;

                // The certificate is wrapped in an X509Certificate2 so that its extensions can be
                // enumerated.
                X509Certificate2 x509 = new System.Security.Cryptography.X509Certificates.X509Certificate2(cert);
                // Extensiones del certificado
                X509ExtensionEnumerator enumerate = x509.Extensions.GetEnumerator();
                while (enumerate.MoveNext())
                {
                    X509Extension extension = enumerate.Current;
                    // Each extension's raw bytes are paired with its OID so that Format can render
                    // them as text.
                    asndata = new System.Security.Cryptography.AsnEncodedData(extension.Oid, extension.RawData);
                    // Buscar la url del OCSP de la CA del certificado
                    if (extension.Oid.FriendlyName == "Acceso a la información de entidad emisora")
                    {
                        // Extension
                        string str = asndata.Format(false).ToString().Trim(); ;
                        // Format(false) renders the extension on one line as comma-separated
                        // fields. In that text, the field after the one naming the OCSP access
                        // method holds the responder location.
                        string[] arr = str.Split(',');

                        // Recorrer campos
                        foreach (string s in arr)
                        {
                            // Extraer url OCSP
                            if (bFlagOcsp)
                            {
                                // This field follows the one that contained the id-ad-ocsp OID
                                // 1.3.6.1.5.5.7.48.1, so it is taken as the OCSP location, and
                                // scanning of this extension stops.
                                urlOcsp = s;
                                bUrlEncontrada = true;
                                break;
                            }

                            // Sacar si en el camo siguiente est la URL de la OCSP de la CA
                            if (s.Contains("(1.3.6.1.5.5.7.48.1)")) { bFlagOcsp = true; }
                        }
                    }

                    // The outer loop over extensions stops once a URL has been found, so only the
                    // first OCSP location is used.
                    if (bUrlEncontrada) break;
                }
                if (urlOcsp != string.Empty)
                {
                    // Only the text after the last equals sign is kept, so a field such as "
                    // Alternative Name=URL=x" yields "x".
                    string[] arr = urlOcsp.Split('=');
                    urlOcsp = arr[(arr.Length) - 1];
                }
                // An empty string is returned when no OCSP location was found; the second
                // ComprobarOCSP turns that into an exception.
                return urlOcsp;
            }
            catch (Exception ex)
            {
                Trazados.Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                AldeVex.CEv2.Trazados.Trazar.FinProceso(typeof(Certificado).ToString() + "::" + System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Comprueba que la respuesta OCSP está firmada por la entidad emisora o por un respondedor autorizado por ella
        /// </summary>
        private static bool VerificarFirmaOCSP(BasicOcspResp basic, X509Certificate certInter)
        {
            // The issuer's public key comes from certInter. This conversion sits outside the try
            // block, so a certificate that cannot be parsed raises an exception instead of
            // returning false.
            AsymmetricKeyParameter issuerKey = ExtractChain(certInter)[0].GetPublicKey();

            try
            {
                // The response is accepted first if the CA signed it directly. An exception during
                // verification is treated as a failed check, and the embedded certificates are
                // tried next.
                if (basic.Verify(issuerKey)) return true;
            }
            catch (Exception) { }

            // Otherwise a delegated responder certificate must be embedded in the response; with
            // none embedded, verification fails.
            Org.BouncyCastle.X509.X509Certificate[] certs = basic.GetCerts();
            if (certs == null) return false;

            foreach (Org.BouncyCastle.X509.X509Certificate responder in certs)
            {
                try
                {
                    // Verify throws unless the issuer's key signed this certificate. The exception
                    // is caught below and the next embedded certificate is tried.
                    responder.Verify(issuerKey);
                    IList<Org.BouncyCastle.Asn1.DerObjectIdentifier> eku = responder.GetExtendedKeyUsage();
                    // The candidate must also carry the id-kp-OCSPSigning extended key usage
                    // before its key is used on the response.
                    if (eku == null || !eku.Contains(Org.BouncyCastle.Asn1.X509.KeyPurposeID.IdKPOcspSigning)) continue;
                    // The first embedded certificate that passes all three checks makes the
                    // response accepted.
                    if (basic.Verify(responder.GetPublicKey())) return true;
                }
                catch (Exception) { }
            }

            // False means neither the issuer nor any qualifying responder certificate verified the
            // signature.
            return false;
        }

        /// <summary>
        /// Comprueba que la respuesta OCSP es la del certificado y la petición enviados (CertID y nonce) y que está vigente
        /// </summary>
        private static bool RespuestaCorresponde(OcspReq request, BasicOcspResp basic, SingleResp singleResp)
        {
            // A responder that does not echo the nonce is accepted; the update times allow five
            // minutes between the clocks, as OpenSSL does.
            Org.BouncyCastle.Asn1.Asn1OctetString nonce = basic.GetExtensionValue(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce);
            // All time checks use UTC with a five-minute allowance on each side.
            DateTime dAhora = DateTime.UtcNow;
            // The answer's CertID must equal the single CertID sent. An echoed nonce must equal
            // the one sent. With the time now 12:00 UTC, a thisUpdate of 12:04 passes and 12:06
            // fails, and a nextUpdate of 11:56 passes while 11:54 fails.
            return singleResp.GetCertID().Equals(request.GetRequestList()[0].GetCertID())
                && (nonce == null || nonce.Equals(request.GetExtensionValue(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce)))
                && singleResp.ThisUpdate <= dAhora.AddMinutes(5)
                && (singleResp.NextUpdate == null || singleResp.NextUpdate.Value >= dAhora.AddMinutes(-5));
        }

        /// <summary>
        /// Método para comprobar coherencia de OCSP como no se tiene constancia di plataforma servidora de 
        /// donde es correcto este método o no, se deja en la reserva
        /// </summary>
        private static bool CheckTimeValidity(DateTime thisUpate, DateTime? nextUpdate, int skew, int maxage)
        {
            DateTime dt;

            // All bounds are compared as tick counts against the current UTC time; skew and maxage
            // are given in milliseconds.
            long ticksNow = System.DateTime.UtcNow.Ticks;

            dt = thisUpate.AddMilliseconds((double)skew);
            long thisUpdateMax = dt.Ticks;

            // With skew 300000 (five minutes) and thisUpdate ten minutes ago, thisUpdate plus skew
            // lies five minutes in the past, so the result is false.
            if (thisUpdateMax < ticksNow)
                return false;

            dt = thisUpate.AddMilliseconds((double)maxage);
            long thisUpdateMin = dt.Ticks;

            // With maxage added to thisUpdate, a value still earlier than now gives false.
            if (thisUpdateMin < ticksNow)
                return false;

            if (nextUpdate != null)
            {
                DateTime next = nextUpdate.Value;
                dt = next.AddMilliseconds((double)(-skew));
                long nextUpdateMax = dt.Ticks;

                // nextUpdate minus skew earlier than now gives false; a missing nextUpdate skips
                // both of these checks.
                if (nextUpdateMax < ticksNow)
                    return false;

                // A thisUpdate later than nextUpdate is rejected.
                if (thisUpate.CompareTo(next) > 0)
                    return false;

            }

            return true;
        }
        #endregion /*Metodos de comprobación del certificado*/
    }
}
