/*
 * Encrypts PDF documents with iTextSharp, taking the user password and the permission list from a
 * CE2Config. The file overload opens the input with a PdfReader, using an owner password when one
 * is given. It creates the output file, wraps both in a PdfStamper and hands that stamper to the
 * stamper overload. The stamper overload adds up the configured permissions and calls
 * SetEncryption with the ISO-encoded passwords, 40-bit standard encryption and unencrypted
 * metadata. Closing the stamper then writes the result.
 */
using System;
using System.Text;
using AldeVex.CEv2.Parametrizaciones;
using iTextSharp.text.pdf;
using AldeVex.CEv2.Properties;
using AldeVex.CEv2.Trazados;
using iTextSharp.text;
using AldeVex.CEv2.Misc;
using System.IO;

namespace AldeVex.CEv2.Protecciones
{
    internal class Proteccion
    {
        //ATRIBUTOS

        private CE2Config oCE2Config;

        //CONSTRUCTORES

        public Proteccion(CE2Config _oCE2Config)
        {
            oCE2Config = _oCE2Config;
        }

        /// <summary>
        /// Protege un documento contra manipulamientos
        /// </summary>
        /// <param name="stamper"></param>
        /// <param name="sOwnerPassword"></param>
        public void Proteger(PdfStamper stamper, string sOwnerPassword)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // Comprobamos que recibimos un PDF válido.
                if (stamper == null)
                {
                    // Because this throw is inside the try, the catch below logs it through Trazar
                    // before rethrowing it.
                    throw new Exception(Resources.ERROR_STAMPER_NO_INICIALIZADO);
                }

                // Definiendo que acciones están permitidas sobre el documento PDF
                // Para combinar varios permisos, hay que sumarlos
                int iPermisos = 0;
                // ProtegidoPermisos turns each configured string into a PermisosProteccion value.
                // The values are summed, so an empty list gives 0, and a permission listed twice
                // is added twice.
                foreach (PermisosProteccion p in oCE2Config.ProtegidoPermisos)
                {
                    iPermisos += Convert.ToInt32(p);
                }

                // Instanciando las condiciones del cifrado
                stamper.SetEncryption(
                    DocWriter.GetIsoBytes(oCE2Config.ProtegidoUserPassword)
                    , DocWriter.GetIsoBytes(sOwnerPassword)
                    , iPermisos
                    , PdfWriter.STANDARD_ENCRYPTION_40 | PdfWriter.DO_NOT_ENCRYPT_METADATA);
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Protege un documento contra manipulamientos
        /// </summary>
        /// <param name="sRutaDocumentoEntrada"></param>
        /// <param name="sRutaDocumentoSalida"></param>
        /// <param name="sOwnerPasswordEntrada"></param>
        /// <param name="sOwnerPasswordSalida"></param>
        public bool Proteger(string sRutaDocumentoEntrada, string sRutaDocumentoSalida, string sOwnerPasswordEntrada, string sOwnerPasswordSalida)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            PdfReader reader = null;
            PdfStamper stamper = null;
            FileStream os = null;
            // This check runs before the try, so if it throws, the finally block and its
            // FinProceso trace do not run.
            IOUtils.ComprobarArgumentos(sRutaDocumentoEntrada, sRutaDocumentoSalida);

            try
            {
                // Instanciamos las clases de lectura, escritura y sellado de documentos PDF existentes
                if (sOwnerPasswordEntrada != null)
                {
                    // The input owner password is turned into bytes with ASCII encoding, so each
                    // non-ASCII character becomes '?'.
                    System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
                    reader = new PdfReader(sRutaDocumentoEntrada, encoding.GetBytes(sOwnerPasswordEntrada));
                }
                else
                {
                    reader = new PdfReader(sRutaDocumentoEntrada);
                }
                // FileMode.Create overwrites an existing output file or creates a new one.
                os = new FileStream(sRutaDocumentoSalida, FileMode.Create);
                stamper = new PdfStamper(reader, os);

                Proteger(stamper, sOwnerPasswordSalida);

                // Closing the stamper writes the encrypted document. Setting it to null stops the
                // finally block from closing it a second time.
                stamper.Close();
                stamper = null;

                // The method only ever returns true; every failure leaves as an exception.
                return true;
            }
            finally
            {

               

                // cerramos los streams
                if (stamper != null)
                {
                    // The stamper reaches this point only when an earlier step failed. Errors
                    // while closing it are only logged, so the reader still gets closed.
                    try
                    {
                        stamper.Close();
                    }
                    catch (Exception e)
                    {
                        Trazar.Error(e);
                    }
                }
                if (reader != null)
                {
                    // Errors while closing the reader are logged and then thrown out of the
                    // finally block.
                    try
                    {
                        reader.Close();
                    }
                    catch (Exception e)
                    {
                        Trazar.Error(e);
                        throw e;
                    }
                }

                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

    }
}
