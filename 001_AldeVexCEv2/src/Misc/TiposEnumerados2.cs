/*
 * Enumerations for certificate key type, encryption level, document protection permissions, seal
 * position and stacking, and OCSP response status, plus one enum that lists those enum types by
 * name.
 */
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;

namespace AldeVex.CEv2.Misc
{
    public enum TipoClaveCertificado
    {
        DNI = 0,
        NumeroSerie = 1,
    }
    public enum TipoEncriptacion
    {
        Ninguno = 8,
        /// <summary>
        /// RC4_40 is 0, so an uninitialized TipoEncriptacion reads as RC4_40, not Ninguno.
        /// </summary>
        RC4_40 = 0,
        RC4_128 = 1,
        AES128 = 2
    }
    public enum PermisosProteccion
    {
        None = 0,
        AllowDegradedPrinting = 4,
        AllowModifyContents = 8,
        AllowCopy = 16,
        AllowModifyAnnotations = 32,
        AllowFillIn = 256,
        AllowScreenReaders = 512,
        AllowAssembly = 1024,
        /// <summary>
        /// 2052 is 2048 plus the 4 bit, so this value also contains AllowDegradedPrinting.
        /// </summary>
        AllowPrinting = 2052,
        /// <summary>
        /// 3900 is the sum of every permission bit above: 4+8+16+32+256+512+1024+2048.
        /// </summary>
        AllowAll = 3900
    }
    public enum TiposEnumeradosCE2
    {
        TipoClaveCertificado,
        TipoEncriptacion,
        PermisosProteccion,
        SelloPosicion,
        SelloOrganizacion
    }
    public enum SelloPosicion
    {
        AbajoDerecha,
        AbajoIzquierda,
        ArribaDerecha,
        ArribaIzquierda
    }
    public enum SelloOrganizacion
    {
        Encima,
        Debajo
    }
    public enum TipoRespuestaOCSP
    {
        Valido = 0,
        Caducado = 1,
        Revocado = 2,
        Desconocido = 3,
    }
}
