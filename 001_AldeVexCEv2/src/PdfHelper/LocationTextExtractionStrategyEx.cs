using System;
using System.Collections.Generic;
using System.Text;
using iTextSharp.text.pdf.parser;

namespace AldeVex.CEv2.PdfHelper
{
    /// <summary>
    /// Estrategia de extracción que además del texto de la página guarda, por cada línea, su texto y
    /// las esquinas superior izquierda e inferior derecha (en la línea base) de su recuadro.
    /// </summary>
    public class LocationTextExtractionStrategyEx : ITextExtractionStrategy
    {
        /// <summary>
        /// Una línea de texto con su posición en la página.
        /// </summary>
        public class TextLocation
        {
            public string Text;
            public Vector TopLeft;
            public Vector BottomRight;
        }

        private readonly List<TextRenderInfo> lsTrozos = new List<TextRenderInfo>();
        private readonly List<TextLocation> lsLineas = new List<TextLocation>();

        /// <summary>
        /// Las líneas de la página, de arriba abajo; se rellenan en GetResultantText.
        /// </summary>
        public List<TextLocation> TextLocationInfo
        {
            get { return lsLineas; }
        }

        public void BeginTextBlock() { }

        public void EndTextBlock() { }

        public void RenderText(TextRenderInfo renderInfo)
        {
            if (renderInfo.GetText().Length > 0)
            {
                lsTrozos.Add(renderInfo);
            }
        }

        /// <summary>
        /// Agrupa los trozos cuya línea base está a la misma altura (con medio punto de margen), los
        /// ordena de izquierda a derecha y devuelve las líneas separadas por saltos de línea.
        /// </summary>
        public string GetResultantText()
        {
            lsLineas.Clear();
            List<TextRenderInfo> lsOrdenados = new List<TextRenderInfo>(lsTrozos);
            lsOrdenados.Sort(delegate (TextRenderInfo a, TextRenderInfo b)
            {
                float fA = a.GetBaseline().GetStartPoint()[1];
                float fB = b.GetBaseline().GetStartPoint()[1];
                if (Math.Abs(fA - fB) > 0.5f) return fB.CompareTo(fA);
                return a.GetBaseline().GetStartPoint()[0].CompareTo(b.GetBaseline().GetStartPoint()[0]);
            });

            StringBuilder sbTexto = new StringBuilder();
            TextLocation oLinea = null;
            float fFinAnterior = 0;
            foreach (TextRenderInfo oTrozo in lsOrdenados)
            {
                Vector vInicio = oTrozo.GetBaseline().GetStartPoint();
                Vector vFin = oTrozo.GetBaseline().GetEndPoint();
                Vector vArriba = oTrozo.GetAscentLine().GetStartPoint();
                if (oLinea == null || Math.Abs(oLinea.BottomRight[1] - vInicio[1]) > 0.5f)
                {
                    oLinea = new TextLocation() { Text = oTrozo.GetText(), TopLeft = new Vector(vInicio[0], vArriba[1]), BottomRight = vFin };
                    lsLineas.Add(oLinea);
                }
                else
                {
                    // Un hueco mayor que un cuarto de la altura del texto se toma como un espacio.
                    float fAltura = vArriba[1] - vInicio[1];
                    oLinea.Text += (vInicio[0] - fFinAnterior > fAltura / 4 ? " " : "") + oTrozo.GetText();
                    oLinea.TopLeft = new Vector(oLinea.TopLeft[0], Math.Max(oLinea.TopLeft[1], vArriba[1]));
                    oLinea.BottomRight = new Vector(Math.Max(oLinea.BottomRight[0], vFin[0]), oLinea.BottomRight[1]);
                }
                fFinAnterior = vFin[0];
            }
            foreach (TextLocation l in lsLineas)
            {
                if (sbTexto.Length > 0) sbTexto.Append('\n');
                sbTexto.Append(l.Text);
            }
            return sbTexto.ToString();
        }
    }
}
