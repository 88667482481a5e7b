' Code-behind for the reviews form: it copies the case and document ids from the form, switches
' the form to edit mode, then binds the grid to the form's colegiados table so that only the id,
' name and review columns show. Edit mode lets existing rows be edited but not added or removed.
' The save button only closes the form. Every method uses the same error pattern: a
' LogSavedException is rethrown as is, and any other exception is logged remotely and then
' replaced by a new LogSavedException.
Imports Generic
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents.Wrapped.Generic
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Entidades

''' --------------------------------------------------------------------------------------------
''' <summary>
'''     Clase de código del formulario de reseñas.
''' </summary>
''' <remarks>
''' </remarks>
''' --------------------------------------------------------------------------------------------
Public Class FormResenasCode
''' <summary>
''' The form this class drives. It is set once in the constructor, and every other method reaches
''' the form's controls and data table through it.
''' </summary>
Private m_oForm As FormResenas

Private m_iIdExpediente As Int32
Private m_iIdDocumento As Int32

Private Const MARCA_RESENA As String = " (R) "

Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

''' <summary>
''' Display widths per grid column. Only id_Colegiado, Nombre and Resena are ever applied, and the
''' zero entries belong to columns that stay hidden.
''' </summary>
Private Enum iColumnsColegiadosInfoWidth
id_Colegiado = 35
Nombre = 200
        Porcentaje = 0
        Gestion_cobro = 0
        Irpf = 0
        Resena = 470
    End Enum

    ''' <summary>
    ''' Ordinals must follow the column order of dTableColegiados, because they are used directly as
    ''' column indexes. For example, Resena is ordinal 11.
    ''' </summary>
    Private Enum iColumnsColegiadosInfo
        id_expediente
        id_Documento
        id_entidad
        id_tipo_Colegiado
        id_Colegiado
        Nombre
        Porcentaje
        id_Gestion_cobro
        Id_Irpf
        Porcentaje_Irpf
        id_canal
        Resena
End Enum
    Private m_bDocumentoCobrado As Boolean

    ''' ------------------------------------------------------------------------------
''' <summary>
'''     Creación de una instancia de la clase de código.
''' </summary>
'''
''' <param name="frmForm">Formulario de la seccion que contendrá la clase de código.</param>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Public Sub New(ByRef frmForm As FormResenas)
Try
m_oForm = frmForm
Catch ex As Log.LogSavedException
' Already logged further down, so it is rethrown without logging it a second time.
Throw ex
Catch ex As Exception
' Any other failure is logged once and then wrapped, so callers only ever see LogSavedException.
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub


''' ------------------------------------------------------------------------------
''' <summary>
'''     Carga del formulario de la seccion
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Friend Sub Form_Load()

Try
' The ids are copied from the form before the mode change and the grid fill that follow.
m_iIdExpediente = m_oForm.IdExpediente
m_iIdDocumento = m_oForm.IdDocumento

ModoEdicion()

            RellenarGridColegiadosInfo()
Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Evento click de guardar
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Friend Sub buttonGuardar_Click()
Dim irdo As Int32

Try
            ' Nothing is persisted in this method; closing the form is its whole effect.
            m_oForm.Close()

Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Cambio a modo edición de los controles
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Private Sub ControlesModoEdicion()
Try
' Rows can be edited in place but not added or removed, which matches the grid setup in
' RellenarGridColegiadosInfo.
m_oForm.GridResenas.EnableAddNew = False
m_oForm.GridResenas.EnableEdit = True
            m_oForm.GridResenas.EnableRemove = False

m_oForm.buttonGuardar.Enabled = True
Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Cambio a modo edición del formulario
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Private Sub ModoEdicion()
Try
' Layout is suspended so the display-mode change and the control settings are applied in one pass.
m_oForm.SuspendLayout()
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)

' Runs after ChangeDisplayMode, so these control settings are the last values applied.
ControlesModoEdicion()

m_oForm.ResumeLayout()

Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Cambio de edición a consulta de los controles
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Private Sub ModoConsulta()
Try
m_oForm.SuspendLayout()

            m_oForm.ChangeDisplayMode(Gui.DisplayModes.View)
            ' In view mode the button panel stays usable while saving is turned off.
            m_oForm.panelBotones.Enabled = True
m_oForm.buttonGuardar.Enabled = False

m_oForm.ResumeLayout()
Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Rellena el grid de información de colegiados
''' </summary>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Private Sub RellenarGridColegiadosInfo()
Dim irdo As Int32

Try
            Dim oGrid As Gui.Forms.WinDataGrid = m_oForm.GridResenas

oGrid.SuspendLayout()

oGrid.EnableAddNew = False
oGrid.EnableEdit = True
            oGrid.EnableRemove = False

'Bind con la tabla de datos
            oGrid.Bind(m_oForm.dTableColegiados)

'Establece los cell types de las columnas
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_expediente), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_Documento), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_tipo_Colegiado), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_entidad), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_Colegiado), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.Nombre), Gui.Forms.WinDataGrid.CellTypes.[Static])
            oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.Porcentaje), Gui.Forms.WinDataGrid.CellTypes.[Static])
oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.id_Gestion_cobro), Gui.Forms.WinDataGrid.CellTypes.[Static])
            oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.Id_Irpf), Gui.Forms.WinDataGrid.CellTypes.[Static])
            oGrid.SetColumnCellType(CInt(iColumnsColegiadosInfo.Resena), Gui.Forms.WinDataGrid.CellTypes.[Static])

            'Columna Nombre de solo lectura
            oGrid.Binder.InternalColumns(CInt(iColumnsColegiadosInfo.Nombre)).StyleInfo.Clickable = False

            'Indica la longitud máxima de la colummna descripción
            oGrid.Binder.InternalColumns(CInt(iColumnsColegiadosInfo.Resena)).StyleInfo.MaxLength = 250

'Oculta todas las columnas a excepción de las de id_colegiado, nombre y reseña
            oGrid.SetColHidden(CInt(iColumnsColegiadosInfo.id_expediente) + 1, m_oForm.dTableColegiados.Columns.Count, True)
            oGrid.SetColHidden(CInt(iColumnsColegiadosInfo.id_Colegiado) + 1, CInt(iColumnsColegiadosInfo.id_Colegiado) + 1, False)
            oGrid.SetColHidden(CInt(iColumnsColegiadosInfo.Nombre) + 1, CInt(iColumnsColegiadosInfo.Nombre) + 1, False)
            oGrid.SetColHidden(CInt(iColumnsColegiadosInfo.Resena) + 1, CInt(iColumnsColegiadosInfo.Resena) + 1, False)

            'Establece los anchos de las columnas visibles
            oGrid.SetColWidth(CInt(iColumnsColegiadosInfo.Resena) + 1, CInt(iColumnsColegiadosInfo.Resena) + 1, CInt(iColumnsColegiadosInfoWidth.Resena))
            oGrid.SetColWidth(CInt(iColumnsColegiadosInfo.Nombre) + 1, CInt(iColumnsColegiadosInfo.Nombre) + 1, CInt(iColumnsColegiadosInfoWidth.Nombre))
oGrid.SetColWidth(CInt(iColumnsColegiadosInfo.id_Colegiado) + 1, CInt(iColumnsColegiadosInfo.id_Colegiado) + 1, CInt(iColumnsColegiadosInfoWidth.id_Colegiado))

'Establece el lenguaje
oGrid.ChangeLanguage(ResourcesPool.Manager)

oGrid.Refresh()
oGrid.ResumeLayout()

' Only the local reference is cleared; the form still owns the grid.
oGrid = Nothing

Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException()
End Try
End Sub

''' ------------------------------------------------------------------------------
''' <summary>
'''     Cambia el lenguaje
''' </summary>
''' <param name="oMultiLanguage">ResourcesPool a utilizar para el cambio de lenguaje</param>
''' <remarks></remarks>
''' ------------------------------------------------------------------------------
Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
' The try block is empty, so this method leaves the form's language as it is.
Try
Catch ex As Log.LogSavedException
Throw ex
Catch ex As Exception
Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
Throw New Log.LogSavedException()
End Try
End Sub

End Class
