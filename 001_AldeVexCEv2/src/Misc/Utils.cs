using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using AldeVex.CEv2.Parametrizaciones;
using AldeVex.CEv2.Properties;

namespace AldeVex.CEv2.Misc
{
    /// <summary>
    /// Utilidades de conversión usadas por la configuración y el estampado.
    /// </summary>
    internal static class Utils
    {
        /// <summary>
        /// Convierte el nombre de un valor en el enumerado indicado.
        /// </summary>
        public static object StringToEnumerate(string sValor, TiposEnumeradosCE2 enumTipo)
        {
            Type tipo;
            switch (enumTipo)
            {
                case TiposEnumeradosCE2.TipoClaveCertificado: tipo = typeof(TipoClaveCertificado); break;
                case TiposEnumeradosCE2.TipoEncriptacion: tipo = typeof(TipoEncriptacion); break;
                case TiposEnumeradosCE2.PermisosProteccion: tipo = typeof(PermisosProteccion); break;
                case TiposEnumeradosCE2.SelloPosicion: tipo = typeof(SelloPosicion); break;
                default: tipo = typeof(SelloOrganizacion); break;
            }
            if (sValor == null || !Enum.IsDefined(tipo, sValor.Trim()))
            {
                throw new Exception(Resources.ERROR_RESOURCES_STRING_TO_ENUM);
            }
            return Enum.Parse(tipo, sValor.Trim());
        }

        /// <summary>
        /// Una página es A3 cuando su lado mayor supera el lado mayor de la página A4 de la configuración.
        /// </summary>
        public static bool CalcularSiEsA3(float fAncho, float fAlto, CE2Config oCE2Config)
        {
            float fLadoA4 = Math.Max(oCE2Config.EstampadoAnchoA4, oCE2Config.EstampadoAltoA4);
            return Math.Max(fAncho, fAlto) > fLadoA4 + 1;
        }

        /// <summary>
        /// Convierte un color "#RRGGBB" en un System.Drawing.Color.
        /// </summary>
        public static System.Drawing.Color ColorFromHexadecimal(string sColor)
        {
            try
            {
                return System.Drawing.ColorTranslator.FromHtml(sColor);
            }
            catch (Exception)
            {
                throw new Exception(Resources.ERROR_RESOURCES_INVALID_COLOR);
            }
        }

        /// <summary>
        /// Fecha en gallego, por ejemplo "14 de decembro de 2026".
        /// </summary>
        public static string GetFechaFormateadaGallego(DateTime dFecha)
        {
            return dFecha.ToString("d 'de' MMMM 'de' yyyy", new CultureInfo("gl-ES"));
        }

        /// <summary>
        /// Busca en la cadena los números de DNI (8 cifras y letra) y NIE (X, Y o Z, 7 cifras y letra).
        /// </summary>
        public static string[] BuscarDNI(string sCadena)
        {
            List<string> lsDnis = new List<string>();
            if (sCadena == null) return lsDnis.ToArray();
            foreach (Match m in Regex.Matches(sCadena, @"(?<![0-9A-Za-z])(\d{8}|[XYZxyz]\d{7})[A-Za-z](?![0-9A-Za-z])"))
            {
                lsDnis.Add(m.Value.ToUpper());
            }
            return lsDnis.ToArray();
        }
    }
}
