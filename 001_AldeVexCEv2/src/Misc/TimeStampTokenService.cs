/*
 * Adds an RFC 3161 timestamp to each signer of a PKCS7/CMS signature. It reads the timestamp
 * authority URL from appSettings and hashes each signer's signature value with SHA1. That hash is
 * sent to the authority by HTTP POST, and the response is checked against the request. The
 * returned token is added to the signer's unsigned attributes, and the signed data is rebuilt with
 * the new signers. Requests go one at a time, one per signer, so any network or validation error
 * aborts the whole call and no partial result is returned.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;

namespace AldeVex.CEv2.Misc
{
    /// <summary>
    /// Añade a una firma PKCS7 el sello de tiempo (RFC 3161) de la autoridad de sellado cuya URL da
    /// el appSetting "CE2UrlTSA".
    /// </summary>
    internal static class TimeStampTokenService
    {
        private const string KEY_URL_TSA = "CE2UrlTSA";

        /// <summary>
        /// Pide un sello de tiempo sobre el valor de la firma de cada firmante y lo añade como
        /// atributo no firmado (id-aa-timeStampToken).
        /// </summary>
        public static byte[] InsertTimeStamp(byte[] oFirma)
        {
            // A missing or empty key throws here, before the signature is parsed or any request is
            // sent.
            string sUrl = ConfigurationManager.AppSettings.Get(KEY_URL_TSA);
            if (String.IsNullOrEmpty(sUrl))
            {
                throw new Exception("No se ha configurado la URL de la autoridad de sellado de tiempo (" + KEY_URL_TSA + ").");
            }

            CmsSignedData oSignedData = new CmsSignedData(oFirma);
            List<SignerInformation> lsFirmantes = new List<SignerInformation>();
            foreach (SignerInformation oFirmante in oSignedData.GetSignerInfos().GetSigners())
            {
                // The imprint is the SHA1 of the signature value bytes, not of the signed content,
                // and it must stay SHA1 to match TspAlgorithms.Sha1 in PedirSello.
                TimeStampToken oToken = PedirSello(sUrl, DigestUtilities.CalculateDigest("SHA1", oFirmante.GetSignature()));

                // The attribute value is a SET holding the token re-parsed from its DER encoding.
                Org.BouncyCastle.Asn1.Cms.Attribute oAtributo = new Org.BouncyCastle.Asn1.Cms.Attribute(
                    PkcsObjectIdentifiers.IdAASignatureTimeStampToken, new DerSet(Asn1Object.FromByteArray(oToken.GetEncoded())));
                Asn1EncodableVector vAtributos = new Asn1EncodableVector();
                // Existing unsigned attributes are copied first so they are kept, and the new
                // token is appended after them.
                if (oFirmante.UnsignedAttributes != null)
                {
                    foreach (Asn1Encodable a in oFirmante.UnsignedAttributes.ToAsn1EncodableVector())
                    {
                        vAtributos.Add(a);
                    }
                }
                vAtributos.Add(oAtributo);
                // ReplaceUnsignedAttributes returns a new SignerInformation, so the list collects
                // replacements and oSignedData is left unchanged until the rebuild below.
                lsFirmantes.Add(SignerInformation.ReplaceUnsignedAttributes(oFirmante, new AttributeTable(vAtributos)));
            }
            return CmsSignedData.ReplaceSigners(oSignedData, new SignerInformationStore(lsFirmantes)).GetEncoded();
        }

        private static TimeStampToken PedirSello(string sUrl, byte[] aHash)
        {
            TimeStampRequestGenerator oGenerador = new TimeStampRequestGenerator();
            // Asks the authority to include its signing certificate in the token.
            oGenerador.SetCertReq(true);
            // DateTime.Now.Ticks is used as the nonce, and Validate later checks that the response
            // echoes it.
            TimeStampRequest oPeticion = oGenerador.Generate(TspAlgorithms.Sha1, aHash, BigInteger.ValueOf(DateTime.Now.Ticks));
            byte[] aPeticion = oPeticion.GetEncoded();

            HttpWebRequest oHttp = (HttpWebRequest)WebRequest.Create(sUrl);
            oHttp.Method = "POST";
            oHttp.ContentType = "application/timestamp-query";
            // ContentLength has to be set before GetRequestStream opens the body.
            oHttp.ContentLength = aPeticion.Length;
            using (Stream s = oHttp.GetRequestStream())
            {
                s.Write(aPeticion, 0, aPeticion.Length);
            }
            // GetResponse throws a WebException on an HTTP error status, so only successful
            // replies reach the parser.
            using (HttpWebResponse oRespuestaHttp = (HttpWebResponse)oHttp.GetResponse())
            using (Stream s = oRespuestaHttp.GetResponseStream())
            using (MemoryStream ms = new MemoryStream())
            {
                s.CopyTo(ms);
                TimeStampResponse oRespuesta = new TimeStampResponse(ms.ToArray());
                // A mismatched nonce or imprint throws here, while a rejected status can leave
                // TimeStampToken null, which the check below turns into an exception with the
                // status text.
                oRespuesta.Validate(oPeticion);
                if (oRespuesta.TimeStampToken == null)
                {
                    throw new Exception("La autoridad de sellado de tiempo no devolvió un sello: " + oRespuesta.GetStatusString());
                }
                return oRespuesta.TimeStampToken;
            }
        }
    }
}
