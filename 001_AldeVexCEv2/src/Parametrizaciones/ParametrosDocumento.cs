using System;
using System.Collections.Generic;
using System.Linq;
using iTextSharp.text.xml.xmp;
using System.IO;
using System.Xml.Serialization;

namespace AldeVex.CEv2.Parametrizaciones
{
    /// <summary>
    /// Permite almacenar los datos de los metadatos para insertarlos en el fichero selado.
    /// </summary>
    public class ParametrosDocumento
    {
        # region Atributtes

        /// <summary>
        /// Each key is written by its property setter, and this dictionary is the only thing
        /// passed to the XMP writer.
        /// </summary>
        private Dictionary<string, string> _data = new Dictionary<string, string>();

        /// <summary>
        /// Exposes the live dictionary rather than a copy, so changes through it also change the
        /// packet.
        /// </summary>
        internal Dictionary<string, string> Data
        {
            get { return _data; }
        }

        public string Author
        {
            // Reading a property that was never set throws KeyNotFoundException.
            get { return _data["Author"]; }
            // Assigning through the indexer replaces any earlier value, so each property
            // can be set again.
            set { _data["Author"] = value; }
        }

        public string Title
        {
            get { return _data["Title"]; }
            set { _data["Title"] = value; }
        }

        public string Subject
        {
            get { return _data["Subject"]; }
            set { _data["Subject"] = value; }
        }

        public string Keywords
        {
            get { return _data["Keywords"]; }
            set { _data["Keywords"] = value; }
        }

        public string Producer
        {
            get { return _data["Producer"]; }
            set { _data["Producer"] = value; }
        }

        public string Creator
        {
            get { return _data["Creator"]; }
            set { _data["Creator"] = value; }
        }
                
        #endregion

        #region Constructors

        public ParametrosDocumento() { }

        public ParametrosDocumento(string author, string title, string subject, string keywords, string producer, string creator)
        {
            // Every property is set here; a later assignment to any of them replaces the
            // value.
            this.Author = author;
            this.Title = title;
            this.Subject = subject;
            this.Keywords = keywords;
            this.Producer = producer;
            this.Creator = creator;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Obtiene los Metadatos en un buffer.
        /// </summary>
        /// <returns>Buffer con los datos ya organizados.</returns>
        public byte[] GetStreamedMetaData()
        {
            byte[] fileData;
            using (MemoryStream ms = new MemoryStream())
            {
                // Only the keys already set are passed to the writer, so a property left unset
                // adds nothing.
                XmpWriter m_Writer = new XmpWriter(ms, new System.util.NullValueDictionary<string, string>(this._data));
                // The writer must be closed before ToArray so that the whole packet has been
                // written into the stream.
                m_Writer.Close();

                fileData = ms.ToArray();
            }
            return fileData;
        }

        #endregion
    }
}
