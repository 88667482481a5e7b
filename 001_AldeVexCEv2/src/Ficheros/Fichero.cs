/*
 * Stages the writing of an output document through a temporary file. BeginTrans saves the intended
 * output path and swaps the caller's output path for a temporary name. The caller writes its
 * document there, then calls CommitTrans to copy the temporary over the intended path and delete
 * it, or RollbackTrans to delete it. Each method traces its start and end through Trazar and logs
 * any exception before rethrowing it.
 */
using System;
using System.IO;
using System.Reflection;
using AldeVex.CEv2.Properties;
using AldeVex.CEv2.Trazados;
namespace AldeVex.CEv2.Ficheros
{
    internal static class Fichero
    {
        #region Funciones Privadas

        /// <summary>
        /// Appends the current tick count and ".pdf" to the given path, so "entrada.pdf" with a
        /// tick count of 123 gives "entrada.pdf123.pdf"; two calls within the same tick would
        /// return the same name.
        /// </summary>
        private static string CrearNombreTemporal(string sRuta)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                return sRuta + DateTime.Now.Ticks + ".pdf";
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                // The finally block runs on both success and failure, so every start trace gets a
                // matching end trace.
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        private static void ReemplazarOriginalPorTemporal(string sRutaOriginal, string sRutaTemporal)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                //Comprobamos que exista el fichero temporal
                if (!File.Exists(sRutaTemporal))
                {
                    // Checking first means nothing is copied when the temporary file is missing,
                    // and the intended output path is left untouched.
                    throw new Exception(Resources.ERROR_TEMPORAL_FILE_NOT_FOUND);
                }
                else
                {
                    // Passing true lets the commit replace an existing output file; the temporary
                    // file stays in place here and is deleted separately by CommitTrans.
                    File.Copy(sRutaTemporal, sRutaOriginal, true);
                }
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        #endregion

        #region Función Rollback

        /// <summary>
        /// Deshace una transacción de creación de un documento.
        /// </summary>
        public static void RollbackTrans(string sRuta)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                // BorrarTemporal throws on a missing file, so this check makes rollback do nothing
                // when the temporary file was never written.
                if (File.Exists(sRuta))
                {
                    BorrarTemporal(sRuta);
                }
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        #endregion

        #region Funciones Comunes

        /// <summary>
        /// Guarda la ruta de salida original y sustituye la ruta de salida por una ruta temporal
        /// </summary>
        /// <param name="sRutaSalidaOriginal">Recibe por referencia la ruta del fichero que debería generarse</param>
        /// <param name="sRutaDocumentoSalida">Recibe por referencia la ruta de salida y devuelve la ruta temporal</param>
        /// <param name="sRutaDocumentoEntrada">Recibe la ruta del fichero de entrada</param>
        public static void BeginTrans(ref string sRutaSalidaOriginal, ref string sRutaDocumentoSalida, ref string sRutaDocumentoEntrada)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                // The intended path must be saved before the next line overwrites
                // sRutaDocumentoSalida with the temporary name.
                sRutaSalidaOriginal = sRutaDocumentoSalida;
                // The temporary name is built from the input path rather than the output path, so
                // the temporary file is created beside the input document.
                sRutaDocumentoSalida = CrearNombreTemporal(sRutaDocumentoEntrada);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Expects sRutaDocumentoSalida to be the temporary path that BeginTrans produced, and the
        /// file to exist; otherwise the copy step throws.
        /// </summary>
        public static void CommitTrans(string sRutaSalidaOriginal, string sRutaDocumentoSalida)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                ReemplazarOriginalPorTemporal(sRutaSalidaOriginal, sRutaDocumentoSalida);
                // Runs only after the copy succeeds, so a failed copy leaves the temporary file in
                // place for RollbackTrans to delete.
                BorrarTemporal(sRutaDocumentoSalida);
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        private static void BorrarTemporal(string sRutaDocumentoSalida)
        {
            Trazar.InicioProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            try
            {
                //Si el fichero temporal no existe lanzamos una excepción porque no hay nada que eliminar
                if (!File.Exists(sRutaDocumentoSalida))
                {
                    // Unlike RollbackTrans, a missing file is treated as an error here, so
                    // CommitTrans fails if the temporary file disappears after the copy.
                    throw new Exception(Resources.ERROR_TEMPORAL_FILE_NOT_FOUND_CANT_DELETE);
                }
                else
                {
                    File.Delete(sRutaDocumentoSalida);
                }
            }
            catch (Exception ex)
            {
                Trazar.Error(ex);
                throw ex;
            }
            finally
            {
                Trazar.FinProceso(typeof(Fichero) + "::" + MethodInfo.GetCurrentMethod().Name);
            }
        }

        #endregion
    }
}
