using System;
using System.IO;
using System.Security.Cryptography;
using AldeVex.CEv2.Properties;

namespace AldeVex.CEv2.Misc
{
    /// <summary>
    /// Utilidades de ficheros.
    /// </summary>
    internal static class IOUtils
    {
        /// <summary>
        /// Comprueba que el documento de entrada existe y que la ruta de salida es válida.
        /// </summary>
        public static void ComprobarArgumentos(string sRutaDocumentoEntrada, string sRutaDocumentoSalida)
        {
            if (String.IsNullOrEmpty(sRutaDocumentoEntrada) || !File.Exists(sRutaDocumentoEntrada))
            {
                throw new Exception(Resources.ERROR_INPUTFILE_NOT_FOUND);
            }
            if (String.IsNullOrEmpty(sRutaDocumentoSalida) || sRutaDocumentoSalida.IndexOfAny(Path.GetInvalidPathChars()) != -1
                || String.IsNullOrEmpty(Path.GetFileName(sRutaDocumentoSalida)))
            {
                throw new Exception(Resources.ERROR_INVALID_OUTPUTFILE);
            }
        }

        /// <summary>
        /// Devuelve el resumen SHA1 del fichero en hexadecimal.
        /// </summary>
        public static string CalcularHash(string sRutaFichero)
        {
            if (!File.Exists(sRutaFichero))
            {
                throw new Exception(Resources.ERROR_ARCHIVO_NO_ENCONTRADO);
            }
            using (FileStream fs = File.OpenRead(sRutaFichero))
            using (SHA1 sha = SHA1.Create())
            {
                return BitConverter.ToString(sha.ComputeHash(fs)).Replace("-", "");
            }
        }
    }
}
