' Holds the logic behind FormTipoPlantilla, which builds one instance with a reference to itself
' and forwards its Load and button events here. Load binds the combo to the first table of the
' form's dSetFuente and selects the first row. The two button methods set the form's DialogResult
' and close it. Each method logs unexpected exceptions to the remote log and rethrows them as
' LogSavedException, so the form's handlers show an error without logging it a second time.
Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor

Public Class FormTipoPlantillaCode

  '*******************************************************************************
#Region "Zona de Declaraciones de constantes, variables del formulario"
  '*******************************************************************************

#Region "Declaración de constantes"

#End Region

#Region "Declaración de variables"

  Private m_frm As FormTipoPlantilla
  Private m_dSetAvisosPendientes As DataSet
  Private m_dSetAvisosHistorico As DataSet
  Private iEntidad As Integer

#End Region

#End Region
  '*******************************************************************************

  '*******************************************************************************
#Region "Zona de Constructor"
  '*******************************************************************************

#Region "Initialize Component"

  ''' <summary>
  ''' Only keeps the reference and reads nothing from the form, so it may run before the form's
  ''' controls exist.
  ''' </summary>
  Public Sub New(ByRef frmFormTipoPlantilla As FormTipoPlantilla)
    Try
      '//Asignamos las referencias correctas
      m_frm = frmFormTipoPlantilla

    Catch ex As LogSavedException
      ' A LogSavedException means logging is done, so it is passed on unchanged; any other
      ' exception is logged below and replaced by a new LogSavedException, which the form's
      ' handler reports in an error box.
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw (New LogSavedException)
    End Try
  End Sub

#End Region

#End Region
  '*******************************************************************************

  '*******************************************************************************
#Region "Zona de Eventos del formulario"
  '*******************************************************************************

#Region "Form Load"

  ''' <summary>
  ''' Carga y adecuación del Formulario en memoria
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Friend Sub FormAvisosManuales_Load()

    Try
      'INCIDENCIA 0112 (Mensajes Vistas > Serie Aviso Manual)
      CargarCombo(m_frm.dSetFuente)

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw (New LogSavedException)
    End Try

  End Sub

#End Region

#End Region
  '*******************************************************************************

  '*******************************************************************************
#Region "Zona de métodos privados"
  '*******************************************************************************

#Region "Cargar formulario"

#Region "Funciones de Carga de los combos de los filtros"

  ''' <summary>
  ''' Expects a DataSet with at least one table of at least two columns. A missing table or column
  ''' throws, and an empty table makes setting SelectedIndex to 0 throw ArgumentOutOfRangeException;
  ''' either way the caller receives a LogSavedException.
  ''' </summary>
  Private Sub CargarCombo(ByVal dSetMaster As DataSet)
    Try
      ' Column 0 supplies the key that iPlantilla returns and column 1 the shown text; a row (7,
      ' "A") appears as "A" and yields 7 once chosen.
      With m_frm.comboTipoPlantilla
        .DataSource = dSetMaster.Tables(0)
        .DisplayMember = dSetMaster.Tables(0).Columns(1).ColumnName
        .ValueMember = dSetMaster.Tables(0).Columns(0).ColumnName
        ' Selecting the first row gives the combo a value from the start, which is why Accept can
        ' leave validation out.
        .SelectedIndex = 0
      End With

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw (New LogSavedException)
    End Try
  End Sub

#End Region

#End Region

#End Region
  '*******************************************************************************

  '*******************************************************************************
#Region "Zona de métodos públicos"
  '*******************************************************************************

#Region "Botón Aceptar"

  ''' <summary>
  ''' Determina la acción a realizar cuando se pulsa el botón de aceptar
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Friend Sub buttonAceptar_Click()
    Try

      'no comprobamos nada, vamos a seleccionar una plantilla
      m_frm.DialogResult = DialogResult.OK
      ' DialogResult is what the caller of ShowDialog receives as OK; Close then ends the dialog
      ' explicitly.
      m_frm.Close()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw (New LogSavedException)
    End Try
  End Sub

#End Region

#Region "Botón Cancelar"

  ''' <summary>
  ''' Determina la acción a realizar cuando se pulsa el botón Cancelar
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Friend Sub buttonCancelar_Click()
    Try
      ' Cancel tells the caller not to use the selection, even though the combo still holds a
      ' value.
      m_frm.DialogResult = DialogResult.Cancel
      m_frm.Close()

    Catch ex As LogSavedException
      Throw ex
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw (New LogSavedException)
    End Try
  End Sub

#End Region

#End Region
  '*******************************************************************************


End Class
