/*
 * Writes timestamped messages through System.Diagnostics.Trace. Errors always go out through
 * TraceError. Information messages and method start and end messages go out only when the app
 * setting CE2TrazarInformacion is true.
 */
using System;
using AldeVex.CEv2.Properties;
using System.Configuration ;
using System.Diagnostics;

namespace AldeVex.CEv2.Trazados
{
    /// <summary>
    /// clase que contiene pequeñas utilidades
    /// </summary>
    internal static class Trazar
    {
        private static string KEY_CONFIG = "CE2TrazarInformacion";

        /// <summary>
        /// Read once when Trazar is first used, and a missing key means false. A value that
        /// bool.Parse cannot read makes the type initializer throw, so every later Trazar call
        /// fails with TypeInitializationException.
        /// </summary>
        private static bool TRAZAR_INFORMACION = (ConfigurationSettings.AppSettings.Get(KEY_CONFIG) != null ? bool.Parse(ConfigurationSettings.AppSettings.Get(KEY_CONFIG)) : false);

        /// <summary>
        /// These formats are rebuilt on every access, so each message carries the current time; the
        /// arguments fill {0} and {1}.
        /// </summary>
        private static string ERROR_CADENA_BASE { get { return DateTime.Now.ToString() + " - {0}."; } }
        private static string ERROR_CADENA_BASE_MORE { get { return DateTime.Now.ToString() + " - {0}: {1}."; } }
        private static string INFO_CADENA_BASE { get { return DateTime.Now.ToString() + " - {0}."; } }
        private static string INICIO_CADENA_BASE { get { return DateTime.Now.ToString() + " - Se inicia el metodo {0}."; } }
        private static string FIN_CADENA_BASE { get { return DateTime.Now.ToString() + " - Se termina el metodo {0}."; } }


        public static void Error(Exception ex)
        {
            Trace.TraceError(ERROR_CADENA_BASE, ex.Message);
        }

        public static void Error(string message, Exception ex)
        {
            Trace.TraceError(ERROR_CADENA_BASE_MORE, message, ex.Message);
        }

        public static void Info(string message)
        {
            if (TRAZAR_INFORMACION)
            {
                Trace.TraceInformation(INFO_CADENA_BASE, message);
            }
        }

        public static void InicioProceso(string nombre)
        {
            if (TRAZAR_INFORMACION)
            {
                Trace.TraceInformation(INICIO_CADENA_BASE, nombre);
            }
        }

        public static void FinProceso(string nombre)
        {
            if (TRAZAR_INFORMACION)
            {
                Trace.TraceInformation(FIN_CADENA_BASE, nombre);
            }
        }
     
    }
}
