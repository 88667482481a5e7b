' Drives a bank record form: it loads the bank, its offices and its addresses, phones and mails
' from server entity objects, shows them in the form's controls, and writes edits or a new bank
' back. The form's IdEntidad decides the mode: -1 means a bank not yet saved, and any other value
' means an existing one. Each load step fills a DataSet field first, and a matching "EnControles"
' step then copies or binds that field into controls, so loads must come before binds. Office
' forms are not shown here; they are handed to the host through the FormShow event.
Imports Generic.ServiceComponents
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Generic.DataManager
Imports System.Data.SqlDbType
Imports System.Data
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log
Imports Generic.UtilityForms
Imports Gui.Forms
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

Public Class FormFichaBancoCode

#Region " Constants and Variables "
   ''' <summary>
   ''' The form this object works for. Every method reads IdEntidad and the controls through this
   ''' reference.
   ''' </summary>
   Dim m_frmMeFormFichaBanco As FormFichaBanco
   ''' <summary>
   ''' Holds the Bancos table of the current bank. GuardarCambios compares the text boxes against
   ''' its first row, and the Cancel path reloads the controls from it.
   ''' </summary>
   Private m_dSetBanco As DataSet
   ''' <summary>
   ''' Holds the Oficinas table bound to WinListViewOficinas. Row order must match the list order,
   ''' because selection indexes are used as row indexes.
   ''' </summary>
   Friend m_dSetOficinas As DataSet
   ''' <summary>
   ''' Holds the Domicilios, Telefonos and Mails tables, loaded in the current UI language.
   ''' </summary>
   Private m_dSetDomTelMails As DataSet
   Dim m_dSetTipos As DataSet

   ''' <summary>
   ''' Raised to ask the host to show a child form. bTieneHijos is passed as False for the office
   ''' forms opened here.
   ''' </summary>
   Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
   Public Event FormShow As FormShowEventHandler

   Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
   Private Const CAMPO_NIF As String = "Nif"
   Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
   Private Const CAMPO_NOMBRE As String = "Nombre"
   Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
   ''' <summary>
   ''' The code shown in WinTextBoxCodigo is stored in the Numero_Entidad column.
   ''' </summary>
   Private Const CAMPO_CODIGO As String = "Numero_Entidad"
   Private Const TABLA_BANCOS As String = "Bancos"
   Private Const TABLA_OFICINAS As String = "Oficinas"

#End Region

#Region "Events -> "
   ''' <summary>
   ''' Every method here uses the same error pattern. A LogSavedException is rethrown untouched. Any
   ''' other exception is sent to the remote log and replaced by a new LogSavedException, so each
   ''' error is logged once and callers only need to catch one type.
   ''' </summary>
   Sub New(ByRef frmFormFichaBanco As FormFichaBanco)
      Try
         m_frmMeFormFichaBanco = frmFormFichaBanco
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub
#End Region

#Region "Properties"
#End Region

#Region "Public Methods"
   ''' <summary>
   ''' Edit mode loads all three DataSets before binding any of them, because the bind steps read
   ''' those fields. New mode loads nothing and disables the office menus, since an office needs a
   ''' saved bank id.
   ''' </summary>
   Friend Sub FormFichaBanco_Load()
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            CargarDataSetBanco()
            CargarDataSetOficinas()
            CargarDataSetDomTelMails()
            CargarDataSetBancoEnControles()
            CargarDatasetOficinasEnControles()
            CargarDataSetDomTelMailEnControles()
            ' The NIF can only be typed in for a new bank. For an existing bank it stays
            ' read-only, and GuardarCambios never writes it.
            m_frmMeFormFichaBanco.WinTextBoxNIF.Enabled = False
            m_frmMeFormFichaBanco.SuspendLayout()
            m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormFichaBanco.ResumeLayout()
            ' The window caption and the form title both show the bank name that was just loaded.
            m_frmMeFormFichaBanco.Text() = m_frmMeFormFichaBanco.WinTextBoxNombre.Text
            m_frmMeFormFichaBanco.EstablecerTitulo(m_frmMeFormFichaBanco.WinTextBoxNombre.Text)

         Else
            m_frmMeFormFichaBanco.Text() = ResourcesPool.GetString("TextNuevoBanco")
            m_frmMeFormFichaBanco.EstablecerTitulo(ResourcesPool.GetString("TextNuevoBanco"))
            ' A new bank opens with the data panel unlocked, so the user can type straight away.
            m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = True
            m_frmMeFormFichaBanco.WinMenuEliminarOficina.Enabled = False
            m_frmMeFormFichaBanco.WinMenuNuevaOficina.Enabled = False
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
      End Try
   End Sub

   ''' <summary>
   ''' Unlocks the data panel of an existing bank for editing. Without a saved id there is nothing
   ''' to edit, so it only shows an error.
   ''' </summary>
   Friend Sub MenuEditarDatosBanco()
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            m_frmMeFormFichaBanco.SuspendLayout()
            m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' Putting the whole form into Edit mode can also touch the NIF box, so the box is set
            ' again and then disabled to keep the NIF fixed.
            m_frmMeFormFichaBanco.WinTextBoxNIF.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormFichaBanco.WinTextBoxNIF.Enabled = False
            m_frmMeFormFichaBanco.ResumeLayout()
            m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = True
         Else
            WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditarBanco"))
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
      End Try
   End Sub

   ''' <summary>
   ''' Opens the shared address editor for this bank, grouped as a bank. The lists are reloaded only
   ''' when the editor returns True.
   ''' </summary>
   Friend Sub MenuEditarDirecciones()
      Dim m_oConfiguracion As ConfiguracionABMs
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            m_oConfiguracion = New ConfiguracionABMs(m_frmMeFormFichaBanco.TablesManager1)
            ' The id is passed as a string. The ABM call both edits the data and reports whether
            ' the lists need refreshing.
            If m_oConfiguracion.ABMDomicilios(CStr(m_frmMeFormFichaBanco.IdEntidad), AgrupadoresTipos.Banco) Then
               CargarDataSetDomTelMails()
               CargarDataSetDomTelMailEnControles()
            End If
            m_oConfiguracion = Nothing
         Else
            WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Same flow as MenuEditarDirecciones, but uses the phone editor. It needs a saved bank id.
   ''' </summary>
   Friend Sub MenuEditarTelefonos()
      Dim m_oConfiguracion As ConfiguracionABMs
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            m_oConfiguracion = New ConfiguracionABMs(m_frmMeFormFichaBanco.TablesManager1)
            If m_oConfiguracion.ABMTelefonos(CStr(m_frmMeFormFichaBanco.IdEntidad)) Then
               CargarDataSetDomTelMails()
               CargarDataSetDomTelMailEnControles()
            End If
            m_oConfiguracion = Nothing
         Else
            WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Same flow as MenuEditarDirecciones, but uses the mail editor. It needs a saved bank id.
   ''' </summary>
   Friend Sub MenuEditarMails()
      Dim m_oConfiguracion As ConfiguracionABMs
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            m_oConfiguracion = New ConfiguracionABMs(m_frmMeFormFichaBanco.TablesManager1)
            If m_oConfiguracion.ABMMails(CStr(m_frmMeFormFichaBanco.IdEntidad)) Then
               CargarDataSetDomTelMails()
               CargarDataSetDomTelMailEnControles()
            End If
            m_oConfiguracion = Nothing
         Else
            WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Opens an empty office form tied to this bank's id. Showing it is left to whoever handles
   ''' FormShow. The NuevaOficina menu stays disabled until the bank has been saved.
   ''' </summary>
   Friend Sub MenuNuevaOficina()
      Dim frmFichaOficina As FormFichaOficinaBanco
      Try
         frmFichaOficina = New Entidades.FormFichaOficinaBanco
         frmFichaOficina.IdBanco = m_frmMeFormFichaBanco.IdEntidad
         RaiseEvent FormShow(frmFichaOficina, False)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Reloads and rebinds the offices and the address, phone and mail lists. The bank's own fields
   ''' are left as they are, so unsaved text in the boxes is kept.
   ''' </summary>
   Friend Sub MenuRefrescar()
      Dim frmFichaOficina As FormFichaOficinaBanco

      Try
         CargarDataSetOficinas()
         CargarDatasetOficinasEnControles()
         CargarDataSetDomTelMails()
         CargarDataSetDomTelMailEnControles()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Deletes the selected office logically and then reloads the office list. The selected list
   ''' index is used as the row index in the Oficinas table, which only holds while the list is
   ''' bound to that same table. Indexing SelectedItems(0) needs a selection.
   ''' </summary>
   Friend Sub MenuEliminarOficina()
      Dim m_oEjemplar As ComponentesDeServidor.Entidades.Banco
      Dim IdOficina As Integer
      Try
         m_oEjemplar = New ComponentesDeServidor.Entidades.Banco
         IdOficina = CInt(m_dSetOficinas.Tables(TABLA_OFICINAS).Rows(m_frmMeFormFichaBanco.WinListViewOficinas.SelectedItems(0).Index)(CAMPO_ID_ENTIDAD))

         ' The current user state goes with the delete call.
         m_oEjemplar.EliminarOficinaLogicamente(IdOficina, EstadoDeUsuario.UsuarioConectado)
         CargarDataSetOficinas()
         CargarDatasetOficinasEnControles()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Opens the selected office. Its Id_Entidad is read from the Oficinas row at the list item's
   ''' index, and the form is linked back to this bank through IdBanco.
   ''' </summary>
   Friend Sub WinListViewOficinas_ItemDblClick()
      Dim frmFichaOficina As FormFichaOficinaBanco
      Dim Id As Integer
      Try
         Id = CInt(m_dSetOficinas.Tables(TABLA_OFICINAS).Rows(m_frmMeFormFichaBanco.WinListViewOficinas.SelectedItems(0).Index)(CAMPO_ID_ENTIDAD))
         frmFichaOficina = New Entidades.FormFichaOficinaBanco(Id)
         frmFichaOficina.IdBanco = m_frmMeFormFichaBanco.IdEntidad
         RaiseEvent FormShow(frmFichaOficina, False)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Saves the record. Both modes run the mandatory field check first, and nothing is saved if it
   ''' fails. An existing bank goes through GuardarCambios; a new one goes through
   ''' GuardarNuevoBanco.
   ''' </summary>
   Friend Sub WinButtonAceptar_Click()
      Dim bResultado As Boolean
      Dim bCamposObligatoriosDatosGenerales As Boolean
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            bCamposObligatoriosDatosGenerales = ComprobarCamposObligatorios()
            If bCamposObligatoriosDatosGenerales Then
               bResultado = GuardarCambios()
               If bResultado Then
                  m_frmMeFormFichaBanco.SuspendLayout()
                  m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
                  m_frmMeFormFichaBanco.ResumeLayout()
                  ' After a successful save the panel is locked again and the title follows the
                  ' saved name.
                  m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = False
                  m_frmMeFormFichaBanco.Text() = m_frmMeFormFichaBanco.WinTextBoxNombre.Text
                  m_frmMeFormFichaBanco.EstablecerTitulo(m_frmMeFormFichaBanco.WinTextBoxNombre.Text)
               Else
                  WinMsgForm.ShowError(ResourcesPool.DefaultError)
                  ' After a failed update, GuardarCambios has already rejected the row changes.
                  ' Reloading the controls from m_dSetBanco therefore brings back the last saved
                  ' values.
                  CargarDataSetBancoEnControles()
               End If
            End If
         Else
            bCamposObligatoriosDatosGenerales = ComprobarCamposObligatorios()
            If bCamposObligatoriosDatosGenerales Then
               ' On success GuardarNuevoBanco sets the form's IdEntidad. Later clicks then take
               ' the edit branch, and the office menus can be enabled.
               bResultado = GuardarNuevoBanco()
               If bResultado Then
                  m_frmMeFormFichaBanco.SuspendLayout()
                  m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
                  m_frmMeFormFichaBanco.ResumeLayout()
                  m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = False
                  m_frmMeFormFichaBanco.WinMenuEliminarOficina.Enabled = True
                  m_frmMeFormFichaBanco.WinMenuNuevaOficina.Enabled = True
               Else
                  WinMsgForm.ShowError(ResourcesPool.DefaultError)
               End If
            End If
         End If

      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Cancel discards typed changes. For an existing bank the controls are refilled from
   ''' m_dSetBanco and the panel is locked again. For an unsaved new bank the form is closed and
   ''' disposed, and this object's reference to it is cleared.
   ''' </summary>
   Friend Sub WinButtonCancelar_Click()
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            CargarDataSetBancoEnControles()
            m_frmMeFormFichaBanco.SuspendLayout()
            m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_frmMeFormFichaBanco.ResumeLayout()
            m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = False
         Else
            m_frmMeFormFichaBanco.Close()
            m_frmMeFormFichaBanco.Dispose()
            m_frmMeFormFichaBanco = Nothing
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Refreshes the text that depends on the language. The address, phone and mail lists are
   ''' fetched again only when a DataSet already exists and at least one list has items, because
   ''' GetDomTelMails returns text in ResourcesPool.ActualLanguage. A new bank just gets the
   ''' localized "new bank" title.
   ''' </summary>
   Friend Sub ChangeLanguage()
      Try
         If m_frmMeFormFichaBanco.IdEntidad <> -1 Then
            CargarDataSetBancoEnControles()
            If Not m_dSetDomTelMails Is Nothing Then
               If m_frmMeFormFichaBanco.WinListViewDomicilios.Items.Count > 0 OrElse m_frmMeFormFichaBanco.WinListViewTelefonos.Items.Count > 0 OrElse m_frmMeFormFichaBanco.WinListViewMails.Items.Count > 0 Then
                  CargarDataSetDomTelMails()
                  CargarDataSetDomTelMailEnControles()
               End If
            End If
            If Not m_dSetBanco Is Nothing Then
               m_frmMeFormFichaBanco.EstablecerTitulo(m_frmMeFormFichaBanco.WinTextBoxNombre.Text)
               m_frmMeFormFichaBanco.Text = m_frmMeFormFichaBanco.WinTextBoxNombre.Text
            End If
         Else
            m_frmMeFormFichaBanco.EstablecerTitulo(ResourcesPool.GetString("TextNuevoBanco"))
            m_frmMeFormFichaBanco.Text = ResourcesPool.GetString("TextNuevoBanco")
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub
#End Region

#Region "Private Methods"

   ''' <summary>
   ''' Asks the server entity for this bank's offices and replaces m_dSetOficinas with the result.
   ''' The controls keep the old data until CargarDatasetOficinasEnControles runs.
   ''' </summary>
   Friend Sub CargarDataSetOficinas()
      Dim m_oEjemplar As ComponentesDeServidor.Entidades.Banco
      Try
         m_oEjemplar = New ComponentesDeServidor.Entidades.Banco
         m_dSetOficinas = m_oEjemplar.GetOficinasBanco(m_frmMeFormFichaBanco.IdEntidad)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
         m_oEjemplar = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Binds the office list to the Oficinas table. This keeps list indexes and row indexes aligned,
   ''' which MenuEliminarOficina and WinListViewOficinas_ItemDblClick rely on.
   ''' </summary>
   Friend Sub CargarDatasetOficinasEnControles()
      Try
         m_frmMeFormFichaBanco.WinListViewOficinas.Bind(m_dSetOficinas, TABLA_OFICINAS)
         m_frmMeFormFichaBanco.WinListViewOficinas.Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Loads the bank row for IdEntidad into m_dSetBanco. The field then holds whatever DataSet
   ''' GetBanco returns.
   ''' </summary>
   Private Sub CargarDataSetBanco()
      Dim m_oEjemplar As ComponentesDeServidor.Entidades.Banco
      Try
         m_oEjemplar = New ComponentesDeServidor.Entidades.Banco
         m_dSetBanco = New DataSet(TABLA_BANCOS)
         m_dSetBanco = m_oEjemplar.GetBanco(m_frmMeFormFichaBanco.IdEntidad)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
         If Not m_oEjemplar Is Nothing Then
            m_oEjemplar = Nothing
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Copies the first Bancos row into the four text boxes, turning DBNull into an empty string. It
   ''' needs m_dSetBanco to be loaded with at least one row.
   ''' </summary>
   Private Sub CargarDataSetBancoEnControles()
      Dim miRow As DataRow

      Try
         miRow = m_dSetBanco.Tables(TABLA_BANCOS).Rows(0)
         If Not IsDBNull(miRow(CAMPO_NIF)) Then
            m_frmMeFormFichaBanco.WinTextBoxNIF.Text = miRow(CAMPO_NIF)
         Else
            m_frmMeFormFichaBanco.WinTextBoxNIF.Text = ""
         End If
         If Not IsDBNull(miRow(CAMPO_OBSERVACIONES)) Then
            m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text = miRow(CAMPO_OBSERVACIONES)
         Else
            m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text = ""
         End If
         If Not IsDBNull(miRow(CAMPO_NOMBRE)) Then
            m_frmMeFormFichaBanco.WinTextBoxNombre.Text = miRow(CAMPO_NOMBRE)
         Else
            m_frmMeFormFichaBanco.WinTextBoxNombre.Text = ""
         End If
         If Not IsDBNull(miRow(CAMPO_CODIGO)) Then
            m_frmMeFormFichaBanco.WinTextBoxCodigo.Text = miRow(CAMPO_CODIGO)
         Else
            m_frmMeFormFichaBanco.WinTextBoxCodigo.Text = ""
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
         miRow = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Address, phone and mail data are fetched through the Organismo entity, using the bank id and
   ''' the current UI language.
   ''' </summary>
   Private Sub CargarDataSetDomTelMails()
      Dim m_oEjemplar As ComponentesDeServidor.Entidades.Organismo
      Try
         m_oEjemplar = New ComponentesDeServidor.Entidades.Organismo
         m_dSetDomTelMails = m_oEjemplar.GetDomTelMails(m_frmMeFormFichaBanco.IdEntidad, ResourcesPool.ActualLanguage)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
         m_oEjemplar = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Binds each of the three lists to its own table in m_dSetDomTelMails, by table name.
   ''' </summary>
   Private Sub CargarDataSetDomTelMailEnControles()
      Try
         m_frmMeFormFichaBanco.WinListViewDomicilios.Bind(m_dSetDomTelMails, "Domicilios")
         m_frmMeFormFichaBanco.WinListViewDomicilios.Refresh()
         m_frmMeFormFichaBanco.WinListViewTelefonos.Bind(m_dSetDomTelMails, "Telefonos")
         m_frmMeFormFichaBanco.WinListViewTelefonos.Refresh()
         m_frmMeFormFichaBanco.WinListViewMails.Bind(m_dSetDomTelMails, "Mails")
         m_frmMeFormFichaBanco.WinListViewMails.Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Saves an existing bank only if something changed. The ElseIf chain stops at the first
   ''' difference it finds among Nombre, Codigo and Observaciones, and the NIF is never compared.
   ''' Example: Nombre and Codigo unchanged, Observaciones DBNull and the box holding "  ". The
   ''' trimmed text is "", so bCambios stays False and the method returns True without calling the
   ''' server.
   ''' </summary>
   Private Function GuardarCambios() As Boolean
      Dim miRow As DataRow
      Dim m_oEjemplarBanco As ComponentesDeServidor.Entidades.Banco
      Dim bCambios As Boolean
      Dim bResultado As Boolean

      Try
         miRow = m_dSetBanco.Tables(0).Rows(0)
         If m_frmMeFormFichaBanco.WinTextBoxNombre.Text.Trim <> miRow(CAMPO_NOMBRE) Then
            bCambios = True
         ElseIf m_frmMeFormFichaBanco.WinTextBoxCodigo.Text.Trim <> miRow(CAMPO_CODIGO) Then
            bCambios = True
         ElseIf IsDBNull(miRow(CAMPO_OBSERVACIONES)) Then
            If m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text.Trim <> "" Then
               bCambios = True
            End If
         ElseIf m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text.Trim <> miRow(CAMPO_OBSERVACIONES) Then
            bCambios = True
         End If


         If bCambios Then
            ' Once any change is found, all three editable fields are written back, trimmed, and
            ' the organism type is set to Banco.
            miRow(CAMPO_NOMBRE) = m_frmMeFormFichaBanco.WinTextBoxNombre.Text.Trim
            miRow(CAMPO_OBSERVACIONES) = m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text.Trim
            miRow(CAMPO_CODIGO) = m_frmMeFormFichaBanco.WinTextBoxCodigo.Text.Trim
            miRow(CAMPO_TIPO_ORGANISMO) = TiposOrganismos.Banco
            m_oEjemplarBanco = New ComponentesDeServidor.Entidades.Banco
            If m_oEjemplarBanco.UpdateBanco(m_frmMeFormFichaBanco.IdEntidad, m_dSetBanco, EstadoDeUsuario.UsuarioConectado) Then
               ' On success AcceptChanges makes the new values the baseline for the next
               ' comparison. On failure RejectChanges restores the original values, which
               ' WinButtonAceptar_Click then shows again. bResultado stays False.
               m_dSetBanco.AcceptChanges()
               bResultado = True
            Else
               m_dSetBanco.RejectChanges()
            End If
         Else
            bResultado = True

         End If
         Return bResultado
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      Finally
         miRow = Nothing
      End Try
   End Function

   ''' <summary>
   ''' Builds a one-row Bancos table from the text boxes and inserts it. InsertBanco returns the new
   ''' id, or -1 on failure.
   ''' </summary>
   Private Function GuardarNuevoBanco() As Boolean
      Dim m_oEjemplarBanco As ComponentesDeServidor.Entidades.Banco
      Dim tabla As DataTable
      ' Rows.Add takes these values by position. Index 0 to 5 must match the order in which the
      ' six columns are added below.
      Dim constructor(5) As Object
      Dim iIdBanco As Integer

      Try
         tabla = New DataTable(TABLA_BANCOS)
         tabla.Columns.Add(CAMPO_ID_ENTIDAD, System.Type.GetType("System.Int64"))
         ' The id is -1 until the server assigns the real one.
         constructor(0) = -1
         tabla.Columns.Add(CAMPO_NIF, System.Type.GetType("System.String"))
         constructor(1) = m_frmMeFormFichaBanco.WinTextBoxNIF.Text.Trim
         tabla.Columns.Add(CAMPO_OBSERVACIONES, System.Type.GetType("System.String"))
         constructor(2) = m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text.Trim
         tabla.Columns.Add(CAMPO_NOMBRE, System.Type.GetType("System.String"))
         constructor(3) = m_frmMeFormFichaBanco.WinTextBoxNombre.Text.Trim
         tabla.Columns.Add(CAMPO_TIPO_ORGANISMO, System.Type.GetType("System.Int64"))
         constructor(4) = CInt(TiposOrganismos.Banco)
         tabla.Columns.Add(CAMPO_CODIGO, System.Type.GetType("System.String"))
         constructor(5) = m_frmMeFormFichaBanco.WinTextBoxCodigo.Text.Trim

         tabla.Rows.Add(constructor)
         m_dSetBanco = New DataSet(TABLA_BANCOS)
         m_dSetBanco.Tables.Add(tabla)
         m_oEjemplarBanco = New ComponentesDeServidor.Entidades.Banco
         iIdBanco = m_oEjemplarBanco.InsertBanco(m_dSetBanco, EstadoDeUsuario.UsuarioConectado)

         If iIdBanco <> -1 Then
            ' On success the new id goes into the row and the form. FormId becomes "Banco" plus
            ' the id, so id 42 gives "Banco42".
            m_dSetBanco.Tables(0).Rows(0)(CAMPO_ID_ENTIDAD) = iIdBanco
            m_dSetBanco.AcceptChanges()
            m_frmMeFormFichaBanco.IdEntidad() = iIdBanco
            m_frmMeFormFichaBanco.FormId = "Banco" & CStr(m_frmMeFormFichaBanco.IdEntidad)
            Return True

         Else
            ' On failure the DataSet is thrown away and IdEntidad stays -1, so the form remains in
            ' new mode. The function ends without a Return here, which gives False.
            m_dSetBanco.RejectChanges()
            m_dSetBanco.Dispose()
            m_dSetBanco = Nothing
            m_frmMeFormFichaBanco.IdEntidad() = -1
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try

   End Function

   ''' <summary>
   ''' Blanks every text box and list, unlocks NIF entry and the data panel, and sets IdEntidad to
   ''' the type's default value.
   ''' </summary>
   Private Sub LimpiarControles()
      Try
         m_frmMeFormFichaBanco.IdEntidad = Nothing
         m_frmMeFormFichaBanco.WinTextBoxNIF.Text = ""
         m_frmMeFormFichaBanco.WinTextBoxNIF.Enabled = True
         m_frmMeFormFichaBanco.WinTextBoxCodigo.Text = ""
         m_frmMeFormFichaBanco.WinTextBoxNombre.Text = ""
         m_frmMeFormFichaBanco.WinTextBoxObservaciones.Text = ""
         m_frmMeFormFichaBanco.WinListViewDomicilios.Items.Clear()
         m_frmMeFormFichaBanco.WinListViewTelefonos.Items.Clear()
         m_frmMeFormFichaBanco.WinListViewMails.Items.Clear()
         m_frmMeFormFichaBanco.WinListViewOficinas.Items.Clear()
         m_frmMeFormFichaBanco.SuspendLayout()
         m_frmMeFormFichaBanco.ChangeDisplayMode(Gui.DisplayModes.Edit)
         m_frmMeFormFichaBanco.ResumeLayout()
         m_frmMeFormFichaBanco.WinRoundPanel1.Enabled = True
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Drops the three DataSet references. Each one then stays Nothing until its Cargar method runs
   ''' again.
   ''' </summary>
   Private Sub LimpiarVariables()
      Try
         m_dSetBanco = Nothing
         m_dSetDomTelMails = Nothing
         m_dSetOficinas = Nothing
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Sub


   ''' <summary>
   ''' Checks NIF, then Nombre, then Codigo, after trimming each. The first empty one gets its own
   ''' message and takes the focus. Example: NIF "A1" and Nombre "  " shows TextIntroducirNombre,
   ''' focuses Nombre, and returns the default False. Observaciones is optional.
   ''' </summary>
   Private Function ComprobarCamposObligatorios() As Boolean
      Try
         If m_frmMeFormFichaBanco.WinTextBoxNIF.Text.Trim <> "" Then
            If m_frmMeFormFichaBanco.WinTextBoxNombre.Text.Trim <> "" Then
               If m_frmMeFormFichaBanco.WinTextBoxCodigo.Text.Trim <> "" Then
                  Return True
               Else
                  WinMsgForm.ShowError(ResourcesPool.GetString("TextCodigoObligatorio"))
                  m_frmMeFormFichaBanco.WinTextBoxCodigo.Focus()
               End If
            Else
               WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNombre"))
               m_frmMeFormFichaBanco.WinTextBoxNombre.Focus()
            End If
         Else
            WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNif"))
            m_frmMeFormFichaBanco.WinTextBoxNIF.Focus()
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         Dim ex1 As New Exception
         ex1 = ex
         LogClient.SaveErrorInRemoteLogFile(ex1)
         Throw New LogSavedException
      End Try
   End Function

#End Region

End Class
