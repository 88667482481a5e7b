/*
 * Opens related forms from menu actions on a technical-data form: it keeps the form it was built
 * with and reads that form's identifiers to build a document, file or economic-concepts form,
 * which it shows through the owning form's OnFormShow. Every member uses the same error pattern. A
 * LogSavedException is recorded and rethrown unchanged. Any other exception is written to the
 * remote log and replaced by a new LogSavedException, so callers only ever see that type.
 */
namespace SolteVan.TorneRa.RegistroDocumental
{
    using Generic.Log;
    using Gui;
    using Gui.Forms;
    using Microsoft.VisualBasic.CompilerServices;
    using System;

    public class FormDatosTecnicosNuevoCalculoCode
    {
        /// <summary>
        /// The form passed to the constructor; every method reads its identifiers and shows new
        /// forms through it.
        /// </summary>
        private FormDatosTecnicosNuevoCalculo m_frm;

        public FormDatosTecnicosNuevoCalculoCode(FormDatosTecnicosNuevoCalculo frm)
        {
            try
            {
                this.m_frm = frm;
            }
            catch (LogSavedException exception1)
            {
                ProjectData.SetProjectError(exception1);
                LogSavedException exp = exception1;
                // This exception has already been logged elsewhere, so it is passed on unchanged
                // rather than logged a second time.
                throw exp;
            }
            catch (Exception exception2)
            {
                ProjectData.SetProjectError(exception2);
                Exception exp = exception2;
                Client.LogClient.SaveErrorInRemoteLogFile(ref exp, new string[0]);
                // The new exception carries none of the original's details; they exist only in the
                // remote log entry written just above.
                throw new LogSavedException();
            }
        }

        internal void MenuIraDocumentoCE()
        {
            try
            {
                FormDocumento form = new FormDocumento(this.m_frm.IdExpediente, this.m_frm.IdDocumento);
                // The form is assigned to a WinForm variable to call OnFormShow; every method here
                // passes true as its second argument.
                WinForm f = this.m_frm;
                f.OnFormShow(form, true);
            }
            catch (LogSavedException exception1)
            {
                ProjectData.SetProjectError(exception1);
                LogSavedException exp = exception1;
                throw exp;
            }
            catch (Exception exception2)
            {
                ProjectData.SetProjectError(exception2);
                Exception exp = exception2;
                Client.LogClient.SaveErrorInRemoteLogFile(ref exp, new string[0]);
                throw new LogSavedException();
            }
        }

        internal void MenuIraExpedienteCE()
        {
            try
            {
                // Unlike the document form, this form needs only the file identifier.
                FormExpediente form = new FormExpediente(this.m_frm.IdExpediente);
                WinForm f = this.m_frm;
                f.OnFormShow(form, true);
            }
            catch (LogSavedException exception1)
            {
                ProjectData.SetProjectError(exception1);
                LogSavedException exp = exception1;
                throw exp;
            }
            catch (Exception exception2)
            {
                ProjectData.SetProjectError(exception2);
                Exception exp = exception2;
                Client.LogClient.SaveErrorInRemoteLogFile(ref exp, new string[0]);
                throw new LogSavedException();
            }
        }

        internal void MuestraConceptosEconomicos()
        {
            try
            {
                // Eight values are read from the owning form at the moment the menu action runs,
                // so they reflect its current state.
                FormConceptosEconomicos form = new FormConceptosEconomicos(this.m_frm.IdExpediente, this.m_frm.IdDocumento, this.m_frm.ExpedienteCodigo, this.m_frm.IdTipoTrabajo, this.m_frm.TipoFormato, this.m_frm.EnvioCompleto, this.m_frm.IdTituloDocumento, this.m_frm.DelegacionTramite);
                WinForm f = this.m_frm;
                f.OnFormShow(form, true);
            }
            catch (LogSavedException exception1)
            {
                ProjectData.SetProjectError(exception1);
                LogSavedException exp = exception1;
                throw exp;
            }
            catch (Exception exception2)
            {
                ProjectData.SetProjectError(exception2);
                Exception exp = exception2;
                Client.LogClient.SaveErrorInRemoteLogFile(ref exp, new string[0]);
                throw new LogSavedException();
            }
        }
    }
}
