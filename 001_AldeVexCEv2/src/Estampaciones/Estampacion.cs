/*
 * Stamps a seal onto every page of a PDF with iTextSharp, drawing the seal into a small template
 * that is then placed relative to a configured page corner. The path-based methods open the input
 * with an optional owner password, create the output file and a PdfStamper, copy metadata from the
 * shared CE2Config, optionally apply protection, call one of the stamper-based methods and close
 * stamper and reader in finally. The stamper-based methods loop over the pages, pick the over or
 * under content layer, draw logos, barcodes, separator lines and text into a PdfTemplate, and find
 * its anchor with GetActualPosition and GetNormalizedBox for page rotations of 0, 90, 180 or 270.
 * The original-support variants also add form fields on each page and print preferences for the
 * whole document. Every layout value not hard-coded comes from the CE2Config handed to the
 * constructor, the only state the class keeps.
 */
using System;
using System.Collections.Generic;
using System.Text;

using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.pdf.parser;
using BarcodePDF417 = iTextSharp.text.pdf.BarcodePdf417;
using System.Collections.Generic;

using AldeVex.CEv2.Parametrizaciones;
using AldeVex.CEv2.Protecciones;
using AldeVex.CEv2.Trazados;
using AldeVex.CEv2.Misc;


namespace AldeVex.CEv2.Estampaciones
{	
	/// <summary>
	/// Apart from the configuration, all data reaches the methods as parameters and lives in
	/// locals, so one instance can stamp several documents one after another. Most public methods
	/// trace entry and exit through Trazar with a "Type::Method" name, log any exception and
	/// rethrow it, so callers still see every failure.
	/// </summary>
	class Estampacion
	{
        /// <summary>
        /// Source of every seal size, offset, corner, image path, font and colour used below;
        /// assigned only by the constructor and only read afterwards.
        /// </summary>
        private CE2Config oCE2Config = null;

        /// <summary>
        /// Stores the reference as given without checks, so a null configuration only surfaces when
        /// a stamping method first reads one of its values.
        /// </summary>
        public Estampacion(CE2Config _oCE2Config)
		{
			oCE2Config= _oCE2Config;
		}

        /// <summary>
        /// Stamps every page with the configurable seal: the image chosen by iIdSello, the text
        /// literals listed in the config and a rotation angle from EstampadoSelloAngulo. Returns
        /// true on success; failures are traced and rethrown, so false is never returned. The
        /// stamper stays open, and the caller's Close writes the result.
        /// </summary>
        public bool Estampar(PdfStamper stamper, SelloOrganizacion enumSelloOrganizacion, int iIdSello,
            String sCodigoExpediente, DateTime dFecha, String sOwnerPassword)
        {
            // Pairs with the FinProceso call in finally, which runs on both success and failure,
            // so each entry in the trace gets a matching exit.
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // comprobar que el stamper esté correctamente inicializado
                if (stamper == null)
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_STAMPER_NO_INICIALIZADO);

                // número de páginas
                int iNumPages = stamper.Reader.NumberOfPages;

                // iText numbers pages from 1, so the loop runs from 1 to NumberOfPages inclusive;
                // a document reporting no pages leaves the loop at once and the method still
                // returns true.
                int i = 1;
                while (i <= iNumPages)
                {
                    // obtener el tamaño de página
                    Rectangle rPageSize = stamper.Reader.GetPageSizeWithRotation(i);

                    // calcular si es A3
                    bool bEsA3 = Utils.CalcularSiEsA3(rPageSize.Width, rPageSize.Height, oCE2Config);

                    // inicializar el content del stamper
                    PdfContentByte pCB = null;
                    // Encima draws on the layer above the page's existing content, Debajo on the
                    // layer below it, where the page's own drawing can cover the seal. Only these
                    // two cases give pCB a value, and CreateTemplate below needs one.
                    switch (enumSelloOrganizacion)
                    {
                        case SelloOrganizacion.Encima:
                            // GetOverContent takes the page number within the loop, the same
                            // 1-based index used for the size, crop box and rotation of this page.
                            pCB = stamper.GetOverContent(i);
                            break;

                        case SelloOrganizacion.Debajo:
                            pCB = stamper.GetUnderContent(i);
                            break;

                    }

                    // crear una plantilla donde insertaremos el sello
                    PdfTemplate pT = pCB.CreateTemplate(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // obtener la imagen a insertar en la plantilla
                    Image selloImagen = Image.GetInstance(oCE2Config.EstampadoSelloTipoSello(iIdSello));
                    // The position is inside the template, not on the page: the image starts at
                    // the template's lower-left corner, and the template as a whole is placed
                    // later.
                    selloImagen.SetAbsolutePosition(0, 0);
                    // ScaleToFit keeps the image's aspect ratio, shrinking or growing it until it
                    // fits within EstampadoSelloAncho by EstampadoSelloAlto, the same size as the
                    // template. The image comes from the path EstampadoSelloTipoSello gives for
                    // iIdSello and is loaded again on every page.
                    selloImagen.ScaleToFit(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    pT.AddImage(selloImagen);
                    selloImagen.BackgroundColor = BaseColor.Red;

                    // insertamos el texto del expediente
                    pT.BeginText();

                    // fuente para los textos
                    BaseFont baseFont = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuente,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // tamaño de fuente y preparamos para escribir
                    pT.SetFontAndSize(baseFont, oCE2Config.EstampadoFuenteSize);

                    // añadimos los textos literales
                    foreach (ParametrosEstampadoTextoLiteral pTextoLiteral in oCE2Config.EstampadoTextoLiterales)
                    {
                        // Each literal brings its own fill colour, so consecutive literals can be
                        // painted in different colours within the same text block.
                        pT.SetColorFill(pTextoLiteral.iColor);
                        // X and Y are strings and go through Single.Parse with the current
                        // culture, so each must be a number written in that culture's format or
                        // the parse throws and the stamping stops.
                        pT.SetTextMatrix(Single.Parse(pTextoLiteral.X), Single.Parse(pTextoLiteral.Y));

                        // Identificador "1" appends sCodigoExpediente to the literal's own text;
                        // "2" ignores the text and shows the date from
                        // Utils.GetFechaFormateadaGallego; any other value shows the text as it
                        // is. Every branch centres the text on X.
                        if (pTextoLiteral.Identificador == "1")
                        {
                            // The A3 displacement is not added here, so this literal keeps its
                            // configured position even on A3 pages while the seal itself moves.
                            pT.ShowTextAligned(PdfContentByte.ALIGN_CENTER, pTextoLiteral.Texto + sCodigoExpediente, Single.Parse(pTextoLiteral.X), Single.Parse(pTextoLiteral.Y), 0);
                        }
                        else if (pTextoLiteral.Identificador == "2")
                        {
                            // The date is formatted by Utils from dFecha on every page; only the
                            // string it returns reaches the template.
                            String sFechaGallego = Utils.GetFechaFormateadaGallego(dFecha);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_CENTER, sFechaGallego, Single.Parse(pTextoLiteral.X), Single.Parse(pTextoLiteral.Y), 0);
                        }
                        else
                        {
                            // Only this branch adds the A3 displacement to the literal. Example: X
                            // "60", an A3 page and EstampadoSelloDesplazamientoX 20 centre the
                            // text at 80, while literals "1" and "2" stay at 60.
                            pT.ShowTextAligned(PdfContentByte.ALIGN_CENTER, pTextoLiteral.Texto,
                                Single.Parse(pTextoLiteral.X) + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                                Single.Parse(pTextoLiteral.Y) + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0), 0);
                        }
                    }

                    // finalizar escritura
                    pT.EndText();

                    // obtener la cropbox de la hoja
                    Rectangle Box = stamper.Reader.GetCropBox(i);

                    // obtener la rotación de la página y calcular la posición del sello
                    int iPageRotation = stamper.Reader.GetPageRotation(i);

                    // Creamos un rectangle donde mostramos la posición del sello
                    Rectangle rTemp = null;
                    // The configured offsets from the chosen corner, plus the A3 displacement on
                    // A3 pages, go to GetActualPosition, which returns the anchor for this page's
                    // rotation and crop box. The template is then added with the matrix cos a, sin
                    // a, -sin a, cos a, which rotates it by EstampadoSelloAngulo radians, as
                    // Math.Cos and Math.Sin expect, about its lower-left corner placed at the
                    // returned Left and Bottom.
                    rTemp = GetActualPosition(oCE2Config.EstampadoSelloX + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                        oCE2Config.EstampadoSelloY + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0),
                        iPageRotation, oCE2Config.EstampadoSelloPosicion, rPageSize, Box,
                        oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // Insertamos la plantilla en el content
                    pCB.AddTemplate(pT, (float)Math.Cos(oCE2Config.EstampadoSelloAngulo), (float)Math.Sin(oCE2Config.EstampadoSelloAngulo), (float)-1 * ((float)Math.Sin(oCE2Config.EstampadoSelloAngulo)), (float)Math.Cos(oCE2Config.EstampadoSelloAngulo), rTemp.Left, rTemp.Bottom);

                    i++;
                }

                return true;
            }
            catch (Exception e)
            {
                // Logs the exception and rethrows the same object; the finally block still traces
                // the exit.
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Draws the fixed CVE seal, a horizontal strip divided into columns by hard-coded
        /// coordinates, whose wording and placeholders depend on iTipoSellado. The template takes
        /// its size from the config while the drawing coordinates assume this strip layout. dFecha
        /// fills the date, time and Date lines; dFechaCVE fills the barcode and the CVE date line.
        /// </summary>
        public bool Estampar(PdfStamper stamper, SelloOrganizacion enumSelloOrganizacion,
            String sCodigoExpediente, DateTime dFecha, String sOwnerPassword, String sCVE, DateTime dFechaCVE, Int32 iTipoSellado)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // comprobar que el stamper esté correctamente inicializado
                if (stamper == null)
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_STAMPER_NO_INICIALIZADO);

                // número de páginas
                int iNumPages = stamper.Reader.NumberOfPages;

                int i = 1;
                while (i <= iNumPages)
                {
                    // obtener el tamaño de página
                    Rectangle rPageSize = stamper.Reader.GetPageSizeWithRotation(i);

                    // calcular si es A3
                    bool bEsA3 = Utils.CalcularSiEsA3(rPageSize.Width, rPageSize.Height, oCE2Config);
                    // The A3 check above is still computed but overwritten, so the placement below
                    // never adds the A3 displacement for this seal.
                    bEsA3 = false; // siempre lo forzamos a falso

                    // inicializar el content del stamper
                    PdfContentByte pCB = null;
                    // An Enlace seal always goes on the layer above the page content, whatever
                    // enumSelloOrganizacion says; every other type follows the caller's choice.
                    if (iTipoSellado == (Int32)TipoSellado.Enlace)
                    {
                        pCB = stamper.GetOverContent(i);
                    }
                    else
                    {
                        switch (enumSelloOrganizacion)
                        {
                            case SelloOrganizacion.Encima:
                                pCB = stamper.GetOverContent(i);
                                break;

                            case SelloOrganizacion.Debajo:
                                pCB = stamper.GetUnderContent(i);
                                break;
                        }
                    }

                    // crear una plantilla donde insertaremos el sello
                    PdfTemplate pT = pCB.CreateTemplate(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // obtener la imagen a insertar en la plantilla
                    Image selloImagen = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoTortafen);
                    // The first logo starts 4 points from the template's left edge, inside the
                    // first column, which runs from the separator at 0 to the one at 80.7.
                    selloImagen.SetAbsolutePosition(4, 0);
                    selloImagen.ScaleToFit(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    pT.AddImage(selloImagen);
                    selloImagen.BackgroundColor = BaseColor.Red;

                    // obtener la imagen a insertar en la plantilla
                    Image selloImagen2 = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoAenor);
                    // The second logo sits at 450.5, just right of the separator at 445, in the
                    // last column; its certification lines go at 463.5 further down.
                    selloImagen2.SetAbsolutePosition(450.5f, 0);
                    selloImagen2.ScaleToFit(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    pT.AddImage(selloImagen2);
                    selloImagen2.BackgroundColor = BaseColor.Red;

                    // insertamos el código de barras
                    pT.AddImage(this.GetBarCodeCVE(sCVE, dFechaCVE.ToShortDateString()));

                    // líneas separadoras
                    pT.SetRgbColorStroke(33, 64, 154);
                    // The strokes below draw five vertical separators, 22 points high, at x 0,
                    // 80.7, 206.8, 355 and 445. The text coordinates assume these columns: logo
                    // and organisation name; seal type at 86.1 with code, date and time at 146;
                    // barcode at 212.6 and CVE text at 252.2; signature lines at 360.7 under the
                    // large name at 378.8; and the second logo with its certification lines. The
                    // barcode added just above comes from GetBarCodeCVE, already positioned.
                    pT.SetLineWidth(0.25f);

                    // Each MoveTo and LineTo pair only adds a segment to the current path; nothing
                    // is painted until Stroke, which draws all five in the blue stroke colour and
                    // the 0.25 line width set above.
                    pT.MoveTo(0f, 0f); pT.LineTo(0, 22f);
                    pT.MoveTo(80.7f, 0f); pT.LineTo(80.7f, 22f);
                    pT.MoveTo(206.8f, 0f); pT.LineTo(206.8f, 22f);
                    pT.MoveTo(355f, 0f); pT.LineTo(355f, 22f);
                    pT.MoveTo(445f, 0f); pT.LineTo(445f, 22f);

                    pT.Stroke();

                    // insertamos los textos literales
                    pT.BeginText();

                    // fuente para los textos
                    BaseFont baseFontBook = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteBook,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontMed = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteMed,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontDemi = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteDemi,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // nombre de la organización
                    pT.SetColorFill(((ParametrosEstampadoTextoLiteral)oCE2Config.EstampadoTextoLiterales[0]).iColor);
                    // The organisation name takes two lines at x 22, right of the logo, in the
                    // fill colour of the first configured text literal, so the config list must
                    // hold at least one literal. The three fonts above are created again from
                    // their config paths on every page.
                    pT.SetFontAndSize(baseFontBook, 4.75f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica", 22f, 5.4f, 0);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proyectistas Unidos", 22f, 0.7f, 0);

                    // Visado / Aceptado / Conforme / Firmado / Rexistrado / Vidado / Validado / No válido / integrado
                    if (iTipoSellado == (Int32)TipoSellado.Visado)
                    {
                        // Each seal type writes its label in the column starting at 86.1; Visado
                        // uses one large 19-point word with a 3.5-point note under it at y 7.
                        pT.SetFontAndSize(baseFontDemi, 19f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "visado", 86.1f, 12.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "conforme ao certificado anexo", 86.1f, 7f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        // Borrador switches the fill to light grey, and none of the later colour
                        // changes run for a draft, so every remaining text of a draft seal,
                        // placeholders included, is grey.
                        pT.SetColorFill(new BaseColor(Utils.ColorFromHexadecimal("#C9C9C9")));
                        pT.SetFontAndSize(baseFontDemi, 15f);
                        // The draft's note below is a fixed placeholder of x characters rather
                        // than wording, like the other draft placeholders further down.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "no válido", 86.1f, 12.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxxx xx xxxxxxxxxxx xxxxx", 86.1f, 7f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.RegistroCustodia)
                    {
                        // RegistroCustodia needs two lines for its label, so it uses 11 points
                        // instead of 19 and moves the note down to y 3.2.
                        pT.SetFontAndSize(baseFontDemi, 11f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "rexistro", 86.1f, 16.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "e custodia", 86.1f, 8f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "conforme ao certificado anexo", 86.1f, 3.2f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.Enlace)
                    {
                        // Enlace and EnlaceDocParcial draw exactly the same text; they differ only
                        // in the content layer chosen above, where Enlace is always drawn over the
                        // page.
                        pT.SetFontAndSize(baseFontDemi, 11f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "integrado", 86.1f, 15.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 6f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "en el documento", 86.1f, 8f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "de referencia", 86.1f, 2.3f, 0);
                        pT.SetFontAndSize(baseFontDemi, 5.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "VISADO", 122f, 2.3f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.EnlaceDocParcial)
                    {
                        // A type outside these five writes no label in this column; the rest of
                        // the strip is still drawn.
                        pT.SetFontAndSize(baseFontDemi, 11f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "integrado", 86.1f, 15.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 6f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "en el documento", 86.1f, 8f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "de referencia", 86.1f, 2.3f, 0);
                        pT.SetFontAndSize(baseFontDemi, 5.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "VISADO", 122f, 2.3f, 0);
                    }

                    // CVE
                    pT.SetFontAndSize(baseFontMed, 7f);
                    // Drafts show fixed placeholder text where other types show sCodigoExpediente,
                    // dFecha and the CVE, so no real code or date appears in a draft's text,
                    // although the barcode added earlier still encodes sCVE.
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "XXXXXXX,x", 146f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "dd.MM.yyyy", 146f, 10.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "hh:mm:ss", 146f, 3.2f, 0);

                        pT.SetFontAndSize(baseFontMed, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "CVE: ", 252.2f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Xx xxxxxxx xx xxxx xxxxxxxxx xx xxxxx xxxxxxxxx xx xx", 252.2f, 13.1f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxx xx xxxxxxxxxxxx xx xx xxx xxx XXXX xxx.xxxx.xx/xxx", 252.2f, 8.9f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Fecha: dd.MM.yyyy", 252.2f, 4.7f, 0);
                    }
                    else
                    {
                        // The code line uses the 7-point medium font, then the date and time lines
                        // switch to the book font at the same size.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sCodigoExpediente, 146f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 7f);
                        // The date uses the fixed day.month.year pattern, while ToLongTimeString
                        // below follows the current culture, so the time's form can vary between
                        // machines.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, dFecha.ToString("dd.MM.yyyy"), 146f, 10.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, dFecha.ToLongTimeString(), 146f, 3.2f, 0);

                        pT.SetFontAndSize(baseFontMed, 7f);
                        // dFechaCVE is printed here with the fixed day.month.year pattern, while
                        // the barcode holds the same date in the culture's short date format, so
                        // the two can differ in form.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "CVE: " + sCVE, 252.2f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "La validez de este documento se puede comprobar en la", 252.2f, 13.1f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "zona de verificación de la web del TORTAFEN www.tortafen.example/cve", 252.2f, 8.9f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Fecha: " + dFechaCVE.ToString("dd.MM.yyyy"), 252.2f, 4.7f, 0);
                    }

                    // Non-draft seals paint the large 8-point name at 378.8 in a pale blue, then
                    // switch back to dark blue for the signature lines; the empty draft branches
                    // keep the grey.
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                    }
                    else
                    {
                        pT.SetRgbColorFill(189, 198, 225);
                    }
                    pT.SetFontAndSize(baseFontDemi, 8f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "TORTAFEN", 378.8f, 9.5f, 0);

                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                    }
                    else
                    {
                        pT.SetRgbColorFill(33, 64, 154);
                    }

                    pT.SetFontAndSize(baseFontBook, 3.5f);
                    // The signature lines share x 360.7 and step down by 4.2 points from 19.6 to
                    // 2.8, using the book font for the labels and the medium font for the signer's
                    // name.
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Digital signed by:", 360.7f, 19.6f, 0);
                    pT.SetFontAndSize(baseFontMed, 3.5f);
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxx xxxxxxx xx xxxxxxxxxxx xx xxxxxxx", 360.7f, 15.4f, 0);
                    }
                    else
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica Proyectistas Unidos", 360.7f, 15.4f, 0);
                    }
                    pT.SetFontAndSize(baseFontBook, 3.5f);
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Date: dd.MM.yyyy", 360.7f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Reason: xxxxxx xxxxxxxx xx xxxxxxxxxxx xxxxx", 360.7f, 7f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Location: xxxxxxxx xx xxxxxxxxxx", 360.7f, 2.8f, 0);

                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxx xx xxxxxxxxxx xxxxxxxxxxx", 463.5f, 19.6f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxx xxxxxxxxxxxxx xx xxxxxxxxxxxxx", 463.5f, 15.4f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "UNE-EN ISO 9001", 463.5f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "ER-0430/2010", 463.5f, 7f, 0);
                    }
                    else
                    {
                        // The Date line repeats dFecha; the Reason and Location lines are fixed
                        // text.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Date: " + dFecha.ToString("dd.MM.yyyy"), 360.7f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Reason: Tramitado conforme ao certificado anexo", 360.7f, 7f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Location: Santiago de Compostela", 360.7f, 2.8f, 0);

                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        // The certification lines sit at 463.5, right of the second logo, stepping
                        // down by 4.2 points like the signature lines.
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proceso de supervisión certificado", 463.5f, 19.6f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Red internacional de Certificación", 463.5f, 15.4f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "UNE-EN ISO 9001", 463.5f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "ER-0430/2010", 463.5f, 7f, 0);
                    }

                    // finalizar escritura
                    pT.EndText();

                    // obtener la cropbox de la hoja
                    Rectangle Box = stamper.Reader.GetCropBox(i);

                    // obtener la rotación de la página y calcular la posición del sello
                    int iPageRotation = stamper.Reader.GetPageRotation(i);

                    // Creamos un rectangle donde mostramos la posición del sello
                    Rectangle rTemp = null;
                    // Same corner computation as the first overload, but the rotation is fixed.
                    // The matrix 0, 1, -1, 0 turns the template a quarter turn counter-clockwise,
                    // so a template point (x, y) lands at (Left - y, Bottom + x); the
                    // 22-point-high strip therefore runs up the page and occupies the 22 points
                    // left of Left.
                    rTemp = GetActualPosition(oCE2Config.EstampadoSelloX + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                        oCE2Config.EstampadoSelloY + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0),
                        iPageRotation, oCE2Config.EstampadoSelloPosicion, rPageSize, Box,
                        oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // Insertamos la plantilla en el content
                    pCB.AddTemplate(pT, (float)0, 1, -1, (float)0, rTemp.Left, rTemp.Bottom);

                    i++;
                }

                return true;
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
        /// Draws the same CVE seal as the previous overload, with a layout that also depends on the
        /// current clock and two optional columns: a diligence text when bConDiligencia is true,
        /// and a correction text citing sCodigoExpedienteOriginal and dFechaExpedienteOriginal when
        /// that code is not empty. Both optional texts appear only on non-draft seals, while their
        /// separator lines are drawn for every seal type.
        /// </summary>
        public bool EstamparNuevo(PdfStamper stamper, SelloOrganizacion enumSelloOrganizacion,
            String sCodigoExpediente, DateTime dFecha, String sOwnerPassword, String sCVE, DateTime dFechaCVE,
            Int32 iTipoSellado, Boolean bConDiligencia, String sCodigoExpedienteOriginal, DateTime dFechaExpedienteOriginal)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // comprobar que el stamper esté correctamente inicializado
                if (stamper == null)
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_STAMPER_NO_INICIALIZADO);

                // número de páginas
                int iNumPages = stamper.Reader.NumberOfPages;

                int i = 1;
                while (i <= iNumPages)
                {
                    // obtener el tamaño de página
                    Rectangle rPageSize = stamper.Reader.GetPageSizeWithRotation(i);

                    // calcular si es A3
                    bool bEsA3 = Utils.CalcularSiEsA3(rPageSize.Width, rPageSize.Height, oCE2Config);
                    bEsA3 = false; // siempre lo forzamos a falso

                    // inicializar el content del stamper
                    PdfContentByte pCB = null;
                    // As in the previous overload, Enlace forces the layer above the page content.
                    if (iTipoSellado == (Int32)TipoSellado.Enlace)
                    {
                        pCB = stamper.GetOverContent(i);
                    }
                    else
                    {
                        switch (enumSelloOrganizacion)
                        {
                            case SelloOrganizacion.Encima:
                                pCB = stamper.GetOverContent(i);
                                break;

                            case SelloOrganizacion.Debajo:
                                pCB = stamper.GetUnderContent(i);
                                break;
                        }
                    }

                    // crear una plantilla donde insertaremos el sello
                    PdfTemplate pT = pCB.CreateTemplate(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // obtener la imagen a insertar en la plantilla
                    Image selloImagen = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoTortafen);
                    // The first logo keeps the 4-point inset of the older layout in both date
                    // ranges.
                    selloImagen.SetAbsolutePosition(4, 0);
                    selloImagen.ScaleToFit(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);
                    pT.AddImage(selloImagen);
                    selloImagen.BackgroundColor = BaseColor.Red;

                    // aenor
                    DateTime dHoy = System.DateTime.Now;
                    // These limits are parsed as day/month/year whatever the machine locale.
                    // Before the first limit the layout includes
                    // the second logo and its column; from it on, the later columns shift left.
                    DateTime dAenorFechaImpresionIni = System.DateTime.ParseExact("26/04/2016 00:00:00", "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                    // Both limits are compared with dHoy, which is read inside the page loop, so
                    // every page uses the time at which it is drawn. The first limit decides the
                    // column layout; the second one only changes the RegistroCustodia label.
                    DateTime dAenorFechaImpresionFin = System.DateTime.ParseExact("01/10/2016 00:00:00", "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);


                    // Starting x positions of the optional columns; both branches below assign
                    // them again before any text uses them.
                    float fPosicionXDiligencia = 530;
                    float fPosicionXConCorreccion = 653;

                    // obtener las imagenes e insertarla en la plantilla
                    if (dHoy < dAenorFechaImpresionIni)
                    {
                        // Before the first limit the second logo is drawn at 450.5 as in the
                        // previous overload; from that limit on this column is left out and the
                        // optional columns move left.
                        Image selloImagen2 = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoAenor);
                        selloImagen2.SetAbsolutePosition(450.5f, 0);
                        selloImagen2.ScaleToFit(oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);
                        pT.AddImage(selloImagen2);
                        selloImagen2.BackgroundColor = BaseColor.Red;
                    }

                    // insertamos el código de barras
                    pT.AddImage(this.GetBarCodeCVE(sCVE, dFechaCVE.ToShortDateString()));


                    // líneas separadoras
                    pT.SetRgbColorStroke(33, 64, 154);
                    pT.SetLineWidth(0.25f);
                    pT.MoveTo(0f, 0f); pT.LineTo(0, 22f);
                    pT.MoveTo(80.7f, 0f); pT.LineTo(80.7f, 22f);
                    pT.MoveTo(206.8f, 0f); pT.LineTo(206.8f, 22f);
                    pT.MoveTo(355f, 0f); pT.LineTo(355f, 22f);
                    // Before the first limit the line at 445 is always drawn; 525 opens the first
                    // optional column and 648 the second when both are present. From that limit
                    // on, 445 opens the first optional column and 568 the second, so nothing is
                    // drawn past 355 when neither option applies.
                    if (dHoy < dAenorFechaImpresionIni)
                    {
                        // Each text column starts 5 points right of its separator: 525 + 5 gives
                        // 530 for the diligence and 648 + 5 gives 653 for the correction.
                        fPosicionXDiligencia = 530f;
                        fPosicionXConCorreccion = 653f;
                        pT.MoveTo(445f, 0f); pT.LineTo(445f, 22f);

                        if (bConDiligencia == true)
                        {
                            pT.MoveTo(525f, 0f); pT.LineTo(525f, 22f);
                            // A null sCodigoExpedienteOriginal is not equal to "", so it counts as
                            // present here and in the text branches below.
                            if (sCodigoExpedienteOriginal != "")
                            { pT.MoveTo(648f, 0f); pT.LineTo(648f, 22f); }
                        }
                        else
                        {
                            if (sCodigoExpedienteOriginal != "")
                            { pT.MoveTo(525f, 0f); pT.LineTo(525f, 22f); }
                        }
                    }
                    else
                    {
                        // Without the second logo column the diligence starts at 450, 5 points
                        // right of 445, and the correction at 573, 5 points right of 568.
                        fPosicionXDiligencia = 450;
                        fPosicionXConCorreccion = 573;
                        if (bConDiligencia == true)
                        {
                            pT.MoveTo(445f, 0f); pT.LineTo(445f, 22f);
                            if (sCodigoExpedienteOriginal != "")
                            { pT.MoveTo(568f, 0f); pT.LineTo(568f, 22f); }
                        }
                        else
                        {
                            if (sCodigoExpedienteOriginal != "")
                            {
                                pT.MoveTo(445f, 0f); pT.LineTo(445f, 22f);
                                // With no diligence the correction text takes the first optional
                                // column at 450, right after the separator at 445.
                                fPosicionXConCorreccion = 450;
                            }
                        }

                    }

                    // One Stroke paints every segment added above, whichever layout branch chose
                    // them.
                    pT.Stroke();

                    // insertamos los textos literales
                    pT.BeginText();

                    // fuente para los textos
                    BaseFont baseFontBook = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteBook,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontMed = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteMed,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontDemi = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteDemi,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // nombre de la organización
                    pT.SetColorFill(((ParametrosEstampadoTextoLiteral)oCE2Config.EstampadoTextoLiterales[0]).iColor);
                    // The organisation name and the seal-type labels below match the previous
                    // overload, except for RegistroCustodia, which depends on the second limit.
                    pT.SetFontAndSize(baseFontBook, 4.75f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica", 22f, 5.4f, 0);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proyectistas Unidos", 22f, 0.7f, 0);

                    // Visado / Aceptado / Conforme / Firmado / Rexistrado / Vidado / Validado / No válido / integrado
                    if (iTipoSellado == (Int32)TipoSellado.Visado)
                    {
                        pT.SetFontAndSize(baseFontDemi, 19f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "visado", 86.1f, 12.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "conforme ao certificado anexo", 86.1f, 7f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.SetColorFill(new BaseColor(Utils.ColorFromHexadecimal("#C9C9C9")));
                        pT.SetFontAndSize(baseFontDemi, 15f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "no válido", 86.1f, 12.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxxx xx xxxxxxxxxxx xxxxx", 86.1f, 7f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.RegistroCustodia)
                    {
                        if (dHoy < dAenorFechaImpresionFin)
                        {
                            pT.SetFontAndSize(baseFontDemi, 11f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "rexistro", 86.1f, 16.2f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "e custodia", 86.1f, 8f, 0);
                            pT.SetFontAndSize(baseFontBook, 3.5f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "conforme ao certificado anexo", 86.1f, 3.2f, 0);
                        }
                        else
                        {
                            pT.SetFontAndSize(baseFontDemi, 15f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "rexistro", 86.1f, 12.6f, 0);
                            pT.SetFontAndSize(baseFontBook, 3.5f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "conforme ao certificado anexo", 86.1f, 7f, 0);
                        }
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.Enlace)
                    {
                        pT.SetFontAndSize(baseFontDemi, 11f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "integrado", 86.1f, 15.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 6f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "en el documento", 86.1f, 8f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "de referencia", 86.1f, 2.3f, 0);
                        pT.SetFontAndSize(baseFontDemi, 5.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "VISADO", 122f, 2.3f, 0);
                    }
                    else if (iTipoSellado == (Int32)TipoSellado.EnlaceDocParcial)
                    {
                        pT.SetFontAndSize(baseFontDemi, 11f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "integrado", 86.1f, 15.6f, 0);
                        pT.SetFontAndSize(baseFontBook, 6f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "en el documento", 86.1f, 8f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "de referencia", 86.1f, 2.3f, 0);
                        pT.SetFontAndSize(baseFontDemi, 5.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "VISADO", 122f, 2.3f, 0);
                    }

                    // CVE
                    pT.SetFontAndSize(baseFontMed, 7f);
                    // The code, date and CVE lines follow the same rules as in the previous
                    // overload, placeholders for drafts included.
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "XXXXXXX,x", 146f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "dd.MM.yyyy", 146f, 10.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "hh:mm:ss", 146f, 3.2f, 0);

                        pT.SetFontAndSize(baseFontMed, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "CVE: ", 252.2f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Xx xxxxxxx xx xxxx xxxxxxxxx xx xxxxx xxxxxxxxx xx xx", 252.2f, 13.1f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxx xx xxxxxxxxxxxx xx xx xxx xxx XXXX xxx.xxxx.xx/xxx", 252.2f, 8.9f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Fecha: dd.MM.yyyy", 252.2f, 4.7f, 0);
                    }
                    else
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sCodigoExpediente, 146f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, dFecha.ToString("dd.MM.yyyy"), 146f, 10.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, dFecha.ToLongTimeString(), 146f, 3.2f, 0);

                        pT.SetFontAndSize(baseFontMed, 7f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "CVE: " + sCVE, 252.2f, 17.2f, 0);
                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "La validez de este documento se puede comprobar en la", 252.2f, 13.1f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "zona de verificación de la web del TORTAFEN www.tortafen.example/cve", 252.2f, 8.9f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Fecha: " + dFechaCVE.ToString("dd.MM.yyyy"), 252.2f, 4.7f, 0);
                    }

                    // As before, the empty draft branches keep the grey fill for the rest of a
                    // draft seal.
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                    }
                    else
                    {
                        pT.SetRgbColorFill(189, 198, 225);
                    }
                    pT.SetFontAndSize(baseFontDemi, 8f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "TORTAFEN", 378.8f, 9.5f, 0);

                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                    }
                    else
                    {
                        pT.SetRgbColorFill(33, 64, 154);
                    }

                    pT.SetFontAndSize(baseFontBook, 3.5f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Digital signed by:", 360.7f, 19.6f, 0);
                    pT.SetFontAndSize(baseFontMed, 3.5f);
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxx xxxxxxx xx xxxxxxxxxxx xx xxxxxxx", 360.7f, 15.4f, 0);
                    }
                    else
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica Proyectistas Unidos", 360.7f, 15.4f, 0);
                    }

                    pT.SetFontAndSize(baseFontBook, 3.5f);
                    if (iTipoSellado == (Int32)TipoSellado.Borrador)
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Date: dd.MM.yyyy", 360.7f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Reason: xxxxxx xxxxxxxx xx xxxxxxxxxxx xxxxx", 360.7f, 7f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Location: xxxxxxxx xx xxxxxxxxxx", 360.7f, 2.8f, 0);

                        pT.SetFontAndSize(baseFontBook, 3.5f);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxxxxxx xx xxxxxxxxxx xxxxxxxxxxx", 463.5f, 19.6f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "xxx xxxxxxxxxxxxx xx xxxxxxxxxxxxx", 463.5f, 15.4f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "UNE-EN ISO 9001", 463.5f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "ER-0430/2010", 463.5f, 7f, 0);
                    }
                    else
                    {
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Date: " + dFecha.ToString("dd.MM.yyyy"), 360.7f, 11.2f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Reason: Tramitado conforme ao certificado anexo", 360.7f, 7f, 0);
                        pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Location: Santiago de Compostela", 360.7f, 2.8f, 0);

                        // The certification lines belong to the second logo's column, so non-draft
                        // seals print them only before the first limit; drafts print their
                        // placeholders at 463.5 whatever the date.
                        if (dHoy < dAenorFechaImpresionIni)
                        {
                            pT.SetFontAndSize(baseFontBook, 3.5f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proceso de supervisión certificado", 463.5f, 19.6f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Red internacional de Certificación", 463.5f, 15.4f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "UNE-EN ISO 9001", 463.5f, 11.2f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "ER-0430/2010", 463.5f, 7f, 0);
                        }

                        // The diligence text has five 3.5-point lines from y 19.6 down to 2.8, all
                        // starting at fPosicionXDiligencia as set by the layout branch above.
                        if (bConDiligencia == true)
                        {
                            // TEXTO DE LA DILIGENCIA
                            pT.SetFontAndSize(baseFontBook, 3.5f);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "El Colegio Profesional del Director de Ejecución de la Obra, en ", fPosicionXDiligencia, 19.6f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "el ámbito de su competencia, y en el marco del procedimiento de", fPosicionXDiligencia, 15.4f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "cooperación intercolegial, ha procedido a efectuar las comprobaciones", fPosicionXDiligencia, 11.2f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "pertinentes sobre la documentación suscrita por aquél, dejando", fPosicionXDiligencia, 7f, 0);
                            pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "constancia de ello a través de la presente diligencia", fPosicionXDiligencia, 2.8f, 0);

                            // With both options the correction text takes the next column at
                            // fPosicionXConCorreccion and ends with the original date in
                            // day.month.year and the original code on one line.
                            if (sCodigoExpedienteOriginal != "")
                            {
                                // TEXTO DEL SELLO CON CORRECCION
                                pT.SetFontAndSize(baseFontBook, 3.5f);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "C.F.O. MODIFICADO: Según motivación de la ", fPosicionXConCorreccion, 19.6f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "dirección facultativa, el presente certificado ", fPosicionXConCorreccion, 15.4f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "final de obra modificado, corrige al visado, ", fPosicionXConCorreccion, 11.2f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "en su día por la Cámara Técnica con", fPosicionXConCorreccion, 7f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "fecha: " + dFechaExpedienteOriginal.ToString("dd.MM.yyyy") + " y código: "
                                    + sCodigoExpedienteOriginal, fPosicionXConCorreccion, 2.8f, 0);
                            }
                        }
                        else
                        {
                            // Without a diligence the correction wording is split differently,
                            // putting the original date and the original code on separate lines.
                            if (sCodigoExpedienteOriginal != "")
                            {
                                // TEXTO DEL SELLO CON CORRECCION
                                pT.SetFontAndSize(baseFontBook, 3.5f);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "CFO MODIFICADO: Según motivación de la dirección ", fPosicionXConCorreccion, 19.6f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "facultativa, el presente certificado final de obra ", fPosicionXConCorreccion, 15.4f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "modificado, corrige al visado en su día por el, ", fPosicionXConCorreccion, 11.2f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica con fecha: " + dFechaExpedienteOriginal.ToString("dd.MM.yyyy"), fPosicionXConCorreccion, 7f, 0);
                                pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "y código: " + sCodigoExpedienteOriginal, fPosicionXConCorreccion, 2.8f, 0);
                            }

                        }
                    }

                    // finalizar escritura
                    pT.EndText();

                    // obtener la cropbox de la hoja
                    Rectangle Box = stamper.Reader.GetCropBox(i);

                    // obtener la rotación de la página y calcular la posición del sello
                    int iPageRotation = stamper.Reader.GetPageRotation(i);

                    // Creamos un rectangle donde mostramos la posición del sello
                    Rectangle rTemp = null;
                    rTemp = GetActualPosition(oCE2Config.EstampadoSelloX + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                        oCE2Config.EstampadoSelloY + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0),
                        iPageRotation, oCE2Config.EstampadoSelloPosicion, rPageSize, Box,
                        oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // Insertamos la plantilla en el content
                    pCB.AddTemplate(pT, (float)0, 1, -1, (float)0, rTemp.Left, rTemp.Bottom);

                    i++;
                }

                return true;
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
        /// Stamps a wide strip on every page with a logo, a QR code, the CVE with a per-page
        /// suffix, the file and book numbers and the issue date, then adds form fields: an empty
        /// multiline text field on each page after the covers, and hidden page and CVE fields on
        /// every page. The strip is drawn in an 800 by 50 template whose content starts at x 565.
        /// iNumPaginasPortada counts the leading cover pages and iNumCopiasPorPagina the physical
        /// pages that share one logical page number.
        /// </summary>
        public bool EstamparSelloSoporteOriginal(PdfStamper stamper, SelloOrganizacion enumSelloOrganizacion,
            String sCodigoExpediente, String sOwnerPassword, String sCVE, DateTime dFechaCVE,
            String sCodigoTP, String sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // comprobar que el stamper esté correctamente inicializado
                if (stamper == null)
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_STAMPER_NO_INICIALIZADO);

                // The book number is the last three characters of sCVE, which must be at least
                // three characters long and end in digits, or Substring or Convert.ToInt32 throws.
                // Leading zeros are dropped and the value padded again to two digits, or three
                // from 100 up: an ending of "007" gives "07", "045" gives "45", and "123" stays
                // "123".
                string sNumLibro = sCVE.Substring(sCVE.Length - 3, 3);
                int iNumLibro = Convert.ToInt32(sNumLibro);

                if (iNumLibro > 99)
                    sNumLibro = iNumLibro.ToString().PadLeft(3, '0');
                else
                    sNumLibro = iNumLibro.ToString().PadLeft(2, '0');

                // Pages run from 1; the count is read from the stamper's reader on every pass of
                // the loop.
                for (int i = 1; i <= stamper.Reader.NumberOfPages; i++)
                {
                    // obtener el tamaño de página
                    Rectangle rPageSize = stamper.Reader.GetPageSizeWithRotation(i);

                    // no se tiene en cuenta si es A3
                    bool bEsA3 = false;

                    // inicializar el content del stamper
                    PdfContentByte pCB = null;
                    // Unlike the CVE overloads, no seal type forces the layer above the content
                    // here; only enumSelloOrganizacion decides.
                    switch (enumSelloOrganizacion)
                    {
                        case SelloOrganizacion.Encima:
                            pCB = stamper.GetOverContent(i);
                            break;

                        case SelloOrganizacion.Debajo:
                            pCB = stamper.GetUnderContent(i);
                            break;
                    }

                    // crear una plantilla donde insertaremos el sello
                    PdfTemplate pT = pCB.CreateTemplate(800, 50);

                    // obtener la imagen a insertar en la plantilla
                    // logo
                    float fTORTAFEN_X_OFFSET = 565;
                    // The fixed 565 offset moves every element toward the right of the 800-wide
                    // template: logo at 571, organisation name at 587, separator at 639, text
                    // column at 645 and QR code at 748, whose bottom sits 3.2 points below the
                    // template's.
                    Image selloImagen = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoTortafen);
                    selloImagen.SetAbsolutePosition(fTORTAFEN_X_OFFSET + 6f, 0);
                    // ScaleToFit keeps the logo's aspect ratio within 800 by EstampadoSelloAlto.
                    selloImagen.ScaleToFit(800, oCE2Config.EstampadoSelloAlto);
                    pT.AddImage(selloImagen);
                    selloImagen.BackgroundColor = BaseColor.Red;

                    // código QR
                    pT.AddImage(this.GetCodigoQR(sTextoCodigoQR, fTORTAFEN_X_OFFSET + 183f, -3.2f));

                    // línea separadora
                    pT.SetRgbColorStroke(33, 64, 154);
                    pT.SetLineWidth(0.25f);
                    pT.MoveTo(fTORTAFEN_X_OFFSET + 74f, 0f); pT.LineTo(fTORTAFEN_X_OFFSET + 74f, 22f);
                    pT.Stroke();


                    // insertamos los textos literales
                    pT.BeginText();

                    // fuente para los textos
                    BaseFont baseFontBook = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteBook,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontMed = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteMed,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // nombre de la organización
                    pT.SetColorFill(((ParametrosEstampadoTextoLiteral)oCE2Config.EstampadoTextoLiterales[0]).iColor);
                    pT.SetFontAndSize(baseFontBook, 4.75f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica", fTORTAFEN_X_OFFSET + 22f, 5.4f, 0);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proyectistas Unidos", fTORTAFEN_X_OFFSET + 22f, 0.7f, 0);
                    pT.SetFontAndSize(baseFontMed, 7f);
                    // The first text line is the CVE plus a suffix: cover pages get " POR " and
                    // their physical number, the other pages " PAG " and their logical number,
                    // both padded to at least two digits.
                    string sCodigoCVE = "CVE: " + sCVE;
                    int iPagina;
                    if (i <= iNumPaginasPortada)
                    {
                        iPagina = i;
                        sCodigoCVE += " POR " + i.ToString().PadLeft(2, '0');
                    }
                    else
                    {
                        // Pages after the covers are grouped iNumCopiasPorPagina at a time, each
                        // group sharing one logical number, which is the ceiling of (i -
                        // iNumPaginasPortada) / iNumCopiasPorPagina. With 2 covers and 3 copies,
                        // page 5 gives 3 and then 1, page 6 gives 4 and then 2. A zero
                        // iNumCopiasPorPagina makes the modulo throw DivideByZeroException on the
                        // first page after the covers.
                        iPagina = i - iNumPaginasPortada;
                        if (iPagina % iNumCopiasPorPagina == 0)
                            iPagina = iPagina / iNumCopiasPorPagina;
                        else
                            iPagina = iPagina / iNumCopiasPorPagina + 1;
                        sCodigoCVE += " PAG " + iPagina.ToString().PadLeft(2, '0');
                    }
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sCodigoCVE, fTORTAFEN_X_OFFSET + 80f, 17.2f, 0);
                    pT.SetFontAndSize(baseFontMed, 6f);
                    String sTexto = "EXP. " + sCodigoExpediente;
                    // The T.P. part is left out only when sCodigoTP is exactly ""; a null value is
                    // not equal to "" and adds the label with nothing after it.
                    if (sCodigoTP != "")
                        sTexto += " | T.P. " + sCodigoTP;
                    // The book number computed before the loop is the same on every page.
                    sTexto += " | LIBRO " + sNumLibro;

                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTexto, fTORTAFEN_X_OFFSET + 80f, 10.2f, 0);
                    // ToShortDateString follows the current culture, so the issue date's form
                    // depends on the machine's settings.
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "FECHA DE EMISIÓN: " + dFechaCVE.ToShortDateString(), fTORTAFEN_X_OFFSET + 80f, 3.2f, 0);

                    // finalizar escritura
                    pT.EndText();

                    // obtener la cropbox de la hoja
                    Rectangle Box = stamper.Reader.GetCropBox(i);

                    // obtener la rotación de la página y calcular la posición del sello
                    int iPageRotation = stamper.Reader.GetPageRotation(i);

                    // Creamos un rectangle donde mostramos la posición del sello
                    Rectangle rTemp = null;
                    // The placement uses the configured seal size, not the 800 by 50 template; the
                    // quarter-turn matrix below positions the template only by the returned Left
                    // and Bottom.
                    rTemp = GetActualPosition(oCE2Config.EstampadoSelloX + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                        oCE2Config.EstampadoSelloY + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0),
                        iPageRotation, oCE2Config.EstampadoSelloPosicion, rPageSize, Box,
                        oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // Insertamos la plantilla en el content
                    pCB.AddTemplate(pT, (float)0, 1, -1, (float)0, rTemp.Left, rTemp.Bottom);

                    // Each page after the covers gets an empty multiline field named
                    // "Campo_Texto_" plus the physical page number, in 9-point Arial loaded from a
                    // fixed Windows path, so that font file must exist on the machine running
                    // this.
                    if (i > iNumPaginasPortada)
                    {
                        TextField textField = new TextField(stamper.Writer, new Rectangle(78, 592, 527, 112), "Campo_Texto_" + i.ToString());
                        BaseFont font = BaseFont.CreateFont(@"C:\WINDOWS\Fonts\ARIAL.ttf", "winansi", BaseFont.EMBEDDED);
                        textField.Font = font;
                        textField.FontSize = 9;
                        textField.Options = TextField.MULTILINE;
                        PdfFormField campotexto = textField.GetTextField();
                        stamper.AddAnnotation(campotexto, i);
                    }

                    // Every page also gets two hidden fields from InsertarCampos, keyed by
                    // iPagina, which is the physical number on cover pages and the logical number
                    // after them.
                    Dictionary<string, string> campos = new Dictionary<string, string>();
                    campos.Add("Num_Pagina_" + iPagina.ToString(), iPagina.ToString());
                    campos.Add("CVE_" + iPagina.ToString(), sCVE);
                    InsertarCampos(stamper, i, campos);

                }
                // Stores viewer preferences asking for three copies and a print page range from
                // iNumPaginasPortada to the page count minus one, given as one two-element array;
                // these are hints kept in the document, not a print action.
                stamper.AddViewerPreference(PdfName.Numcopies, new PdfNumber(3));
                int[] prange = { iNumPaginasPortada, stamper.Reader.NumberOfPages - 1 };
                stamper.Writer.AddViewerPreference(PdfName.Printpagerange, new PdfArray(prange));

                return true;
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
        /// Draws the same strip, fields and print preferences as EstamparSelloSoporteOriginal, and
        /// also adds text fields where the page text holds "#ct_" markers. The text is read from
        /// reader for the same page numbers the stamper stamps, so reader must hold at least as
        /// many pages; the file wrapper passes the stamper's own reader.
        /// </summary>
        public bool EstamparSelloSoporteOriginalLibros(PdfStamper stamper, PdfReader reader,
            SelloOrganizacion enumSelloOrganizacion, String sCodigoExpediente, String sOwnerPassword, String sCVE, DateTime dFechaCVE,
            String sCodigoTP, String sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            try
            {
                // comprobar que el stamper esté correctamente inicializado
                if (stamper == null)
                    throw new Exception(AldeVex.CEv2.Properties.Resources.ERROR_STAMPER_NO_INICIALIZADO);

                // Same book number rule as in EstamparSelloSoporteOriginal: the last three
                // characters of sCVE, padded again to two or three digits.
                string sNumLibro = sCVE.Substring(sCVE.Length - 3, 3);
                int iNumLibro = Convert.ToInt32(sNumLibro);

                if (iNumLibro > 99)
                    sNumLibro = iNumLibro.ToString().PadLeft(3, '0');
                else
                    sNumLibro = iNumLibro.ToString().PadLeft(2, '0');



                // Set once any page holds a marker and never reset; being declared outside the
                // page loop, it also enlarges the multiline field on every later page after the
                // covers.
                Boolean bCampSobre = false;

                for (int i = 1; i <= stamper.Reader.NumberOfPages; i++)
                {
                    // obtener el tamaño de página
                    Rectangle rPageSize = stamper.Reader.GetPageSizeWithRotation(i);

                    // no se tiene en cuenta si es A3
                    bool bEsA3 = false;

                    // inicializar el content del stamper
                    PdfContentByte pCB = null;
                    switch (enumSelloOrganizacion)
                    {
                        case SelloOrganizacion.Encima:
                            pCB = stamper.GetOverContent(i);
                            break;

                        case SelloOrganizacion.Debajo:
                            pCB = stamper.GetUnderContent(i);
                            break;
                    }

                    // crear una plantilla donde insertaremos el sello
                    PdfTemplate pT = pCB.CreateTemplate(800, 50);

                    // obtener la imagen a insertar en la plantilla
                    // logo
                    float fTORTAFEN_X_OFFSET = 565;
                    // The logo, QR code, separator and text lines below repeat
                    // EstamparSelloSoporteOriginal at the same offsets.
                    Image selloImagen = Image.GetInstance(oCE2Config.EstampadoSelloRutaLogoTortafen);
                    selloImagen.SetAbsolutePosition(fTORTAFEN_X_OFFSET + 6f, 0);
                    selloImagen.ScaleToFit(800, oCE2Config.EstampadoSelloAlto);
                    pT.AddImage(selloImagen);
                    selloImagen.BackgroundColor = BaseColor.Red;

                    // código QR
                    pT.AddImage(this.GetCodigoQR(sTextoCodigoQR, fTORTAFEN_X_OFFSET + 183f, -3.2f));

                    // línea separadora
                    pT.SetRgbColorStroke(33, 64, 154);
                    pT.SetLineWidth(0.25f);
                    pT.MoveTo(fTORTAFEN_X_OFFSET + 74f, 0f); pT.LineTo(fTORTAFEN_X_OFFSET + 74f, 22f);
                    pT.Stroke();


                    // insertamos los textos literales
                    pT.BeginText();

                    // fuente para los textos
                    BaseFont baseFontBook = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteBook,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // fuente para los textos
                    BaseFont baseFontMed = BaseFont.CreateFont(oCE2Config.EstampadoFuenteRutaFuenteMed,
                        oCE2Config.EstampadoFuenteCodificacion, oCE2Config.EstampadoFuenteEmbebida);

                    // nombre de la organización
                    pT.SetColorFill(((ParametrosEstampadoTextoLiteral)oCE2Config.EstampadoTextoLiterales[0]).iColor);
                    pT.SetFontAndSize(baseFontBook, 4.75f);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Cámara Técnica", fTORTAFEN_X_OFFSET + 22f, 5.4f, 0);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Proyectistas Unidos", fTORTAFEN_X_OFFSET + 22f, 0.7f, 0);
                    pT.SetFontAndSize(baseFontMed, 7f);
                    string sCodigoCVE = "CVE: " + sCVE;
                    int iPagina;
                    if (i <= iNumPaginasPortada)
                    {
                        iPagina = i;
                        sCodigoCVE += " POR " + i.ToString().PadLeft(2, '0');
                    }
                    else
                    {
                        iPagina = i - iNumPaginasPortada;
                        // Same grouping of copies into logical page numbers as in
                        // EstamparSelloSoporteOriginal, with the same need for a nonzero
                        // iNumCopiasPorPagina.
                        if (iPagina % iNumCopiasPorPagina == 0)
                            iPagina = iPagina / iNumCopiasPorPagina;
                        else
                            iPagina = iPagina / iNumCopiasPorPagina + 1;
                        sCodigoCVE += " PAG " + iPagina.ToString().PadLeft(2, '0');
                    }
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sCodigoCVE, fTORTAFEN_X_OFFSET + 80f, 17.2f, 0);

                    pT.SetFontAndSize(baseFontMed, 6f);
                    String sTexto = "EXP. " + sCodigoExpediente;
                    if (sCodigoTP != "")
                        sTexto += " | T.P. " + sCodigoTP;
                    sTexto += " | LIBRO " + sNumLibro;

                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTexto, fTORTAFEN_X_OFFSET + 80f, 10.2f, 0);
                    pT.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "FECHA DE EMISIÓN: " + dFechaCVE.ToShortDateString(), fTORTAFEN_X_OFFSET + 80f, 3.2f, 0);

                    // finalizar escritura
                    pT.EndText();

                    // obtener la cropbox de la hoja
                    Rectangle Box = stamper.Reader.GetCropBox(i);

                    // obtener la rotación de la página y calcular la posición del sello
                    int iPageRotation = stamper.Reader.GetPageRotation(i);

                    // Creamos un rectangle donde mostramos la posición del sello
                    Rectangle rTemp = null;
                    rTemp = GetActualPosition(oCE2Config.EstampadoSelloX + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoX : 0),
                        oCE2Config.EstampadoSelloY + (bEsA3 == true ? oCE2Config.EstampadoSelloDesplazamientoY : 0),
                        iPageRotation, oCE2Config.EstampadoSelloPosicion, rPageSize, Box,
                        oCE2Config.EstampadoSelloAncho, oCE2Config.EstampadoSelloAlto);

                    // Insertamos la plantilla en el content
                    pCB.AddTemplate(pT, (float)0, 1, -1, (float)0, rTemp.Left, rTemp.Bottom);

                    TextField textField;
                    // The Arial file is loaded once per page and shared by the marker fields and
                    // the multiline field of that page.
                    BaseFont font = BaseFont.CreateFont(@"C:\WINDOWS\Fonts\ARIAL.ttf", "winansi", BaseFont.EMBEDDED);
                    PdfFormField campotexto;

                    StringBuilder text = new StringBuilder();
                    ITextExtractionStrategy strategy = new PdfHelper.LocationTextExtractionStrategyEx();
                    // The extraction strategy returns the page text and also records the
                    // positioned text chunks that the loop below walks through.
                    string pageText = PdfTextExtractor.GetTextFromPage(reader, i, strategy);
                    pageText = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.UTF8, System.Text.Encoding.Default.GetBytes(pageText)));
                    text.Append(pageText);

                    String sTextLocation = "";
                    // Field numbering restarts at 1 on every page, since these locals are declared
                    // inside the page loop.
                    int iNumCampo = 1;
                    int iOffset = 0;
                    int iLinea = 1;
                    float fPosX = 0;
                    // A chunk may hold several "#ct_" markers, each followed by four digits giving
                    // the field's width plus 10. The chunk's first marker starts its field 35
                    // points right of element 0 of the chunk's TopLeft, rounded to a whole number;
                    // the second uses x 315 and any later one x 411. Example: "#ct_0110" as first
                    // marker in a chunk at x 100 gives a field from 135 to 235, 9 points tall from
                    // element 1 of BottomRight.
                    foreach (var textobExtraido in ((PdfHelper.LocationTextExtractionStrategyEx)strategy).TextLocationInfo)
                    {
                        sTextLocation = textobExtraido.Text;
                        iLinea = 1;
                        // Each pass handles one marker and shortens the string to the text after
                        // it, so the loop ends once no marker is left.
                        while (sTextLocation != "")
                        {
                            if (sTextLocation.IndexOf("#ct_") != -1)
                            {
                                // The four characters after the marker must be digits or
                                // Convert.ToInt32 throws, and a marker within four characters of
                                // the chunk's end makes Substring throw.
                                iOffset = Convert.ToInt32(sTextLocation.Substring(sTextLocation.IndexOf("#ct_") + 4, 4));
                                bCampSobre = true;
                                if (iLinea == 1)
                                {
                                    fPosX = Convert.ToInt32(textobExtraido.TopLeft[0] + 35);
                                    // The field name joins the physical page, the running field
                                    // count on that page and the marker's position in the chunk,
                                    // for example "ct_page_3_number_2_inline_1".
                                    textField = new TextField(stamper.Writer, new Rectangle(fPosX, textobExtraido.BottomRight[1], fPosX + iOffset - 10, textobExtraido.BottomRight[1] + 9), "ct_page_" + i.ToString() + "_number_" + iNumCampo.ToString() + "_inline_" + iLinea.ToString());
                                }
                                else
                                {
                                    if (iLinea == 2)
                                        fPosX = 315;
                                    else
                                        fPosX = 411;
                                    textField = new TextField(stamper.Writer, new Rectangle(fPosX, textobExtraido.BottomRight[1], fPosX + iOffset - 10, textobExtraido.BottomRight[1] + 9), "ct_page_" + i.ToString() + "_number_" + iNumCampo.ToString() + "_inline_" + iLinea.ToString());
                                }
                                textField.Font = font;
                                // Marker fields use the 6-point Arial loaded above, smaller than
                                // the 9 points of the multiline field.
                                textField.FontSize = 6;
                                campotexto = textField.GetTextField();
                                stamper.AddAnnotation(campotexto, i);
                                iNumCampo++;
                                // Keeps the text after this marker so the next pass finds the
                                // chunk's next marker, whose field takes the next fixed x.
                                sTextLocation = sTextLocation.Substring(sTextLocation.IndexOf("#ct_") + 4);
                                iLinea++;
                            }
                            else
                                sTextLocation = "";
                        }
                    }

                    // Once any marker has been seen, the multiline field's second y is 162 instead
                    // of 112, 50 points further along.
                    if (i > iNumPaginasPortada)
                    {
                        if (bCampSobre)
                            textField = new TextField(stamper.Writer, new Rectangle(78, 592, 527, 162), "Campo_Texto_" + i.ToString());
                        else
                            textField = new TextField(stamper.Writer, new Rectangle(78, 592, 527, 112), "Campo_Texto_" + i.ToString());

                        textField.Font = font;
                        textField.FontSize = 9;
                        textField.Options = TextField.MULTILINE;
                        campotexto = textField.GetTextField();
                        stamper.AddAnnotation(campotexto, i);
                    }

                    Dictionary<string, string> campos = new Dictionary<string, string>();
                    campos.Add("Num_Pagina_" + iPagina.ToString(), iPagina.ToString());
                    campos.Add("CVE_" + iPagina.ToString(), sCVE);
                    InsertarCampos(stamper, i, campos);
                }
                stamper.AddViewerPreference(PdfName.Numcopies, new PdfNumber(3));
                int[] prange = { iNumPaginasPortada, stamper.Reader.NumberOfPages - 1 };
                stamper.Writer.AddViewerPreference(PdfName.Printpagerange, new PdfArray(prange));

                return true;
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

        //Añade un textField por cada par clave/valor del diccionario
        public bool InsertarCampos(PdfStamper stamper, int page, Dictionary<string, string> oCampos)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                // Fields are stacked 30 points apart in a 50-point-wide column at x 40: the first
                // spans y 40 to 70, the second 70 to 100. White text in read-only fields keeps the
                // values out of sight on a white page while a form reader can still get them; each
                // key serves both as the annotation's name and as FieldName. The stamping methods
                // pass two entries per page.
                int sep = 40;
                int acum = 0;
                foreach (KeyValuePair<string, string> campo in oCampos)
                {
                    TextField textField = new TextField(stamper.Writer, new Rectangle(40, sep + acum, 90, sep + acum + 30), campo.Key);
                    textField.Text = campo.Value;
                    textField.FieldName = campo.Key;
                    textField.FontSize = 8;
                    textField.TextColor = new BaseColor(System.Drawing.Color.White);
                    textField.Options = TextField.READ_ONLY;
                    PdfFormField form = textField.GetTextField();
                    stamper.AddAnnotation(form, page);
                    // acum grows by the field height, so fields never overlap however many entries
                    // the dictionary holds.
                    acum = acum + 30;
                }
                return true;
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
        /// Shortcut to the nine-parameter overload with protection off and an empty output
        /// password; returns whatever that overload returns.
        /// </summary>
        public bool Estampar(String sRutaDocumentoEntrada, String sRutaDocumentoSalida,
            SelloOrganizacion enumSelloOrganizacion, int iIdSello, String sCodigoExpediente, DateTime dFecha, String sOwnerPasswordEntrada)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try 
			{
                return this.Estampar(sRutaDocumentoEntrada, sRutaDocumentoSalida, enumSelloOrganizacion, iIdSello, 
                    sCodigoExpediente, dFecha, false, String.Empty, sOwnerPasswordEntrada);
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
        /// Opens sRutaDocumentoEntrada, writes the stamped result to sRutaDocumentoSalida and
        /// applies the configurable seal of the first Estampar overload, optionally protecting the
        /// output with sOwnerPasswordSalida.
        /// </summary>
        public bool Estampar(String sRutaDocumentoEntrada, String sRutaDocumentoSalida, 
            SelloOrganizacion enumSelloOrganizacion, int iIdSello, String sCodigoExpediente, DateTime dFecha, bool bProteger,
            String sOwnerPasswordSalida, String sOwnerPasswordEntrada)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            PdfReader pdfReader = null;
            PdfStamper pdfStamper = null;
            System.IO.FileStream file = null;


            // Runs before the try, so an exception from the argument check skips both the error
            // trace and the closing FinProceso.
            IOUtils.ComprobarArgumentos(sRutaDocumentoEntrada, sRutaDocumentoSalida);
            try
            {
                // A null password opens the input without one; any other string, the empty one
                // included, is converted to ASCII bytes, where ASCIIEncoding turns each non-ASCII
                // character into '?'.
                if (sOwnerPasswordEntrada != null)
                {
                    System.Text.ASCIIEncoding ascii = new System.Text.ASCIIEncoding();
                    pdfReader = new PdfReader(sRutaDocumentoEntrada, ascii.GetBytes(sOwnerPasswordEntrada));
                }
                else
                {
                    pdfReader = new PdfReader(sRutaDocumentoEntrada);
                }

                // FileMode.Create creates the output or truncates an existing file at that path
                // before stamping starts.
                file = new System.IO.FileStream(sRutaDocumentoSalida, System.IO.FileMode.Create);

                // The finished document is written when the stamper is closed in finally; the
                // metadata, protection, stamping and compression settings below must all come
                // before that.
                pdfStamper = new PdfStamper(pdfReader, file);

                // añadimos las metas sacadas del fichero de configuración
                pdfStamper.MoreInfo = oCE2Config.getMetaData();

                // añadimos las xmpMetas sacadas del fichero de configuración
                pdfStamper.XmpMetadata = oCE2Config.getStreamedMetaData();

                // Protection is set up on the stamper before any page is stamped, using
                // sOwnerPasswordSalida.
                if (bProteger == true)
                {
                    // insertar la protección en el PDF
                    Proteccion oProteccion = new Proteccion(oCE2Config);
                    oProteccion.Proteger(pdfStamper, sOwnerPasswordSalida);
                }

                Estampar(pdfStamper, enumSelloOrganizacion, iIdSello, sCodigoExpediente, dFecha, sOwnerPasswordEntrada);

                // balizamos el documento para que la salida se pueda comprimir
                pdfStamper.Writer.SetFullCompression();

                return true;

            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                // Close failures are traced but not rethrown, so they neither replace an exception
                // already leaving the method nor change the returned true. The stamper is closed
                // before the reader it was built on.
                if (pdfStamper != null)
                {
                    try
                    {
                        pdfStamper.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                if (pdfReader != null)
                {
                    try
                    {
                        pdfReader.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        //nuevo sello
        public Boolean EstamparSelloRegistro(PdfStamper stamper, SelloOrganizacion enumSelloOrganizacion, int iIdSello, String sCodigoExpediente, DateTime dFecha)
        {
            // Unlike the other stamper methods this one has no entry or exit trace and no catch,
            // and it closes the stamper itself, so the caller must not use or close it again. Each
            // page gets an image from a fixed path on drive C below its content and "page " plus
            // its number in 18-point Helvetica above it.
            Trazar.Info("aqui1");
            int pageNum = stamper.Reader.NumberOfPages;
            int i = 1;
            Trazar.Info("aqui2");
            PdfContentByte under, over;

            // The image is loaded once and added to every page at 200, 400 in page coordinates,
            // whatever the page's size or rotation.
            Image image = Image.GetInstance("c:\\selloregistro.jpg");
            BaseFont font = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.EMBEDDED);
            image.SetAbsolutePosition(200, 400);
            Trazar.Info("aqui3");
            while (i <= pageNum)
            {
                under = stamper.GetUnderContent(i);
                under.AddImage(image);
                over = stamper.GetOverContent(i);
                // No text position is set before ShowText, so the text starts where the text
                // matrix that BeginText resets begins.
                over.BeginText();
                over.SetFontAndSize(font, 18);
                over.ShowText("page " + i);
                over.EndText();
                i++;
            }
            Trazar.Info("aqui 4");
            // Compression is set before Close, which writes the output.
            stamper.Writer.SetFullCompression();
            Trazar.Info("aqui 5");

            stamper.Close();

            return true;
        }

        /// <summary>
        /// File-to-file wrapper around the CVE overload of Estampar, with the same opening,
        /// metadata, protection and closing steps as the configurable-seal wrapper; iTipoSellado
        /// selects the seal's wording.
        /// </summary>
        public bool EstamparCVE(String sRutaDocumentoEntrada, String sRutaDocumentoSalida,
            SelloOrganizacion enumSelloOrganizacion, String sCodigoExpediente, DateTime dFecha, bool bProteger,
            String sOwnerPasswordSalida, String sOwnerPasswordEntrada, String sCVE, DateTime dFechaCVE, Int32 iTipoSellado)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            PdfReader pdfReader = null;
            PdfStamper pdfStamper = null;
            System.IO.FileStream file = null;


            IOUtils.ComprobarArgumentos(sRutaDocumentoEntrada, sRutaDocumentoSalida);
            try
            {
                // As in the other wrappers, a null password opens the input without one and
                // anything else is sent as ASCII bytes.
                if (sOwnerPasswordEntrada != null)
                {
                    System.Text.ASCIIEncoding ascii = new System.Text.ASCIIEncoding();
                    pdfReader = new PdfReader(sRutaDocumentoEntrada, ascii.GetBytes(sOwnerPasswordEntrada));
                }
                else
                {
                    pdfReader = new PdfReader(sRutaDocumentoEntrada);
                }

                file = new System.IO.FileStream(sRutaDocumentoSalida, System.IO.FileMode.Create);

                pdfStamper = new PdfStamper(pdfReader, file);

                // añadimos las metas sacadas del fichero de configuración
                pdfStamper.MoreInfo = oCE2Config.getMetaData();

                // añadimos las xmpMetas sacadas del fichero de configuración
                pdfStamper.XmpMetadata = oCE2Config.getStreamedMetaData();

                if (bProteger == true)
                {
                    // insertar la protección en el PDF
                    Proteccion oProteccion = new Proteccion(oCE2Config);
                    oProteccion.Proteger(pdfStamper, sOwnerPasswordSalida);
                }

                Estampar(pdfStamper, enumSelloOrganizacion, sCodigoExpediente, dFecha, sOwnerPasswordEntrada, sCVE, dFechaCVE, iTipoSellado);

                // balizamos el documento para que la salida se pueda comprimir
                pdfStamper.Writer.SetFullCompression();

                return true;

            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                if (pdfStamper != null)
                {
                    try
                    {
                        pdfStamper.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                if (pdfReader != null)
                {
                    try
                    {
                        pdfReader.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// File-to-file wrapper for the marker-aware original-support stamp, with the same opening,
        /// metadata, protection and closing steps as the other wrappers.
        /// </summary>
        public bool EstamparPdfSelloSoporteOriginal(String sRutaDocumentoEntrada, String sRutaDocumentoSalida,
            SelloOrganizacion enumSelloOrganizacion, String sCodigoExpediente, bool bProteger,
            String sOwnerPasswordSalida, String sOwnerPasswordEntrada, String sCVE, DateTime dFechaCVE,
            String sCodigoTP, String sTextoCodigoQR, int iNumPaginasPortada, int iNumCopiasPorPagina)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            PdfReader pdfReader = null;
            PdfStamper pdfStamper = null;
            System.IO.FileStream file = null;


            IOUtils.ComprobarArgumentos(sRutaDocumentoEntrada, sRutaDocumentoSalida);
            try
            {
                if (sOwnerPasswordEntrada != null)
                {
                    System.Text.ASCIIEncoding ascii = new System.Text.ASCIIEncoding();
                    pdfReader = new PdfReader(sRutaDocumentoEntrada, ascii.GetBytes(sOwnerPasswordEntrada));
                }
                else
                {
                    pdfReader = new PdfReader(sRutaDocumentoEntrada);
                }

                file = new System.IO.FileStream(sRutaDocumentoSalida, System.IO.FileMode.Create);

                pdfStamper = new PdfStamper(pdfReader, file);

                // añadimos las metas sacadas del fichero de configuración
                pdfStamper.MoreInfo = oCE2Config.getMetaData();

                // añadimos las xmpMetas sacadas del fichero de configuración
                pdfStamper.XmpMetadata = oCE2Config.getStreamedMetaData();

                if (bProteger == true)
                {
                    // insertar la protección en el PDF
                    Proteccion oProteccion = new Proteccion(oCE2Config);
                    oProteccion.Proteger(pdfStamper, sOwnerPasswordSalida);
                }

                // Passes its own reader, so the marker positions come from the same document the
                // stamper writes.
                this.EstamparSelloSoporteOriginalLibros(pdfStamper, pdfReader, enumSelloOrganizacion, sCodigoExpediente, sOwnerPasswordEntrada,
                    sCVE, dFechaCVE, sCodigoTP, sTextoCodigoQR, iNumPaginasPortada, iNumCopiasPorPagina);

                // balizamos el documento para que la salida se pueda comprimir
                pdfStamper.Writer.SetFullCompression();

                return true;

            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
            finally
            {
                if (pdfStamper != null)
                {
                    try
                    {
                        pdfStamper.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                if (pdfReader != null)
                {
                    try
                    {
                        pdfReader.Close();
                    }
                    catch (Exception oErrorClose)
                    {
                        Trazar.Error(oErrorClose);
                    }
                }
                Trazar.FinProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Turns offsets from a corner into the seal's lower-left anchor in the page's unrotated
        /// coordinates. iX is measured inward from the left or right edge and iY from the bottom or
        /// top; on the right or top the seal's own width or height is subtracted, so the offset
        /// applies to its far edge. Example: a normalized right edge of 842, iX 10, width 100 and
        /// AbajoDerecha give fX 732. Callers read only Left and Bottom of the result.
        /// </summary>
        private Rectangle GetActualPosition(float iX, float iY, int rotation, SelloPosicion posicion,
            Rectangle pageBox, Rectangle cropBox, int stampWidth, int stampHeight)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                Rectangle rNormalized = GetNormalizedBox(rotation, pageBox, cropBox);

                float fX;
                float fY;
                switch (posicion)
                {
                    case SelloPosicion.AbajoDerecha:
                        fX = rNormalized.Right - iX - stampWidth;
                        fY = rNormalized.Bottom + iY;
                        break;

                    case SelloPosicion.ArribaIzquierda:
                        fX = rNormalized.Left + iX;
                        // At the top, fY = Top - iY - stampHeight: a top of 595, iY 10 and height
                        // 22 give 563.
                        fY = rNormalized.Top - iY - stampHeight;
                        break;
                    case SelloPosicion.ArribaDerecha:
                        fX = rNormalized.Right - iX - stampWidth;
                        fY = rNormalized.Top - iY - stampHeight;
                        break;
                    // Any other SelloPosicion, AbajoIzquierda included, counts the offsets from
                    // the bottom-left corner.
                    default: // AbajoIzquierda
                        fX = rNormalized.Left + iX;
                        fY = rNormalized.Bottom + iY;
                        break;

                }

                return new Rectangle(fX, fY, stampWidth, stampHeight);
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
        /// Expresses the crop box in the orientation a viewer shows after rotation, where pageBox
        /// is the page size already swapped for 90 and 270. Example: a portrait crop box 0, 0, 595,
        /// 842 with rotation 90 and a pageBox of 842 by 595 gives top 595 - 0 = 595, bottom 595 -
        /// 595 = 0, left 0 and right 842, a landscape box.
        /// </summary>
        private Rectangle GetNormalizedBox(int rotation, Rectangle pageBox, Rectangle cropBox)
        {
            Trazar.InicioProceso(this.GetType().ToString() + "::" + System.Reflection.MethodBase.GetCurrentMethod().Name);

            try
            {
                float fTop;
                float fBottom;
                float fLeft;
                float fRight;
                switch (rotation)
                {
                    case 0:
                        fTop = cropBox.Top;
                        fBottom = cropBox.Bottom;
                        fLeft = cropBox.Left;
                        fRight = cropBox.Right;
                        break;
                    case 90:
                        fTop = pageBox.Height - cropBox.Left;
                        fBottom = pageBox.Height - cropBox.Right;
                        fLeft = cropBox.Bottom;
                        fRight = cropBox.Top;
                        break;
                    case 180:
                        fTop = pageBox.Height - cropBox.Bottom;
                        fBottom = pageBox.Height - cropBox.Top;
                        fLeft = pageBox.Width - cropBox.Right;
                        fRight = pageBox.Width - cropBox.Left;
                        break;
                    case 270:
                        fTop = cropBox.Right;
                        fBottom = cropBox.Left;
                        fLeft = pageBox.Width - cropBox.Top;
                        fRight = pageBox.Width - cropBox.Bottom;
                        break;
                    default:
                        // Rotations other than 0, 90, 180 and 270 throw, which stops the stamping
                        // of the whole document through the callers' catch blocks.
                        throw new ArgumentOutOfRangeException(AldeVex.CEv2.Properties.Resources.ERROR_INVALID_ROTATION);
                }

                return new Rectangle(fLeft, fBottom, fRight, fTop);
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
        /// Builds a PDF417 image of sCVE, a hyphen and sFecha, ASCII-encoded, so non-ASCII
        /// characters become '?'. The macro settings mark it as segment 0 of a two-segment file
        /// with id "1", and error level 2 adds eight correction codewords. The image is set to
        /// exactly 35 by 14.6 points, stretched as needed, and placed at 212.6, 7.1 in the
        /// template, between the separator at 206.8 and the CVE text at 252.2.
        /// </summary>
        private iTextSharp.text.Image GetBarCodeCVE(string sCVE, string sFecha)
        {
            BarcodePDF417 pdf417 = null;
            Image img = null;
            try
            {
                pdf417 = new BarcodePDF417();
                pdf417.Options = BarcodePDF417.PDF417_USE_MACRO;
                pdf417.MacroFileId = "1";
                pdf417.MacroSegmentCount = 2;
                pdf417.MacroSegmentId = 0;

                string sTextoCodigoBarras;
                sTextoCodigoBarras = sCVE + "-" + sFecha;
                System.Text.ASCIIEncoding oEncoding = new System.Text.ASCIIEncoding();
                pdf417.Text = oEncoding.GetBytes(sTextoCodigoBarras);
                pdf417.ErrorLevel = 2;
                img = pdf417.GetImage();

                img.ScaleAbsolute(35, 14.6f); // con esta asignación cambiamos el tamaño del barcode. Medida en Points & and not pixels
                img.SetAbsolutePosition(212.6f, 7.1f); // posición en el PDF
                
                return img;
            }
            catch (Exception e1) 
            {
                Trazar.Error(e1);
                throw e1;
            }
        }

        /// <summary>
        /// Encodes sTexto as a QR code with no encoding hints and places it at x, y in the caller's
        /// template; nothing here scales it, so its size is whatever GetImage returns. The
        /// original-support stamps pass 748 and -3.2, so its bottom sits slightly below the
        /// template's.
        /// </summary>
        private iTextSharp.text.Image GetCodigoQR(string sTexto, float x, float y)
        {
            BarcodeQRCode pQR = null;
            Image img = null;
            try
            {
                pQR = new BarcodeQRCode(sTexto, 1, 1, null);

                img = pQR.GetImage();

                img.SetAbsolutePosition(x, y); // posición en el PDF

                return img;
            }
            catch (Exception e)
            {
                Trazar.Error(e);
                throw e;
            }
        }
    }
}
