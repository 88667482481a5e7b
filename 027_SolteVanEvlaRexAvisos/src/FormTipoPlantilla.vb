' Shows a selection dialog filled from a DataSet that the caller passes in. On Load, the companion
' FormTipoPlantillaCode fills comboTipoPlantilla from the first table of that DataSet. Accept and
' Cancel are forwarded to the companion, which sets DialogResult and closes the form. After an OK,
' the caller reads the chosen key through iPlantilla. All handlers share one error pattern: a
' LogSavedException, which has already been logged, is shown with its own message, and any other
' exception is first sent to the remote log and then reported with the default error text.
Imports Generic
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports System.ComponentModel
Imports System.Windows.forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class FormTipoPlantilla
  Inherits WinForm
  Implements Generic.Resources.IResourceKeys

  Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup


  '*******************************************************************************
#Region "Zona de Declaraciones de constantes, variables del formulario"
  '*******************************************************************************

#Region "Declaración de variables"

  Friend m_ESerieAviso As ETipoSerie
  Friend m_ECanalAviso As ETipoCanal
  Friend m_EFormatoAviso As ETipoFormatoAviso 'Formato del Aviso (pdf / XML)
  ''' <summary>
  ''' Friend so that FormTipoPlantillaCode can read it when filling the combo; it is set in the
  ''' constructor and must already hold a table with at least two columns when Load runs.
  ''' </summary>
  Friend dSetFuente As DataSet
  Private Id_Tipo_Plantilla As Integer
  Private m_frmCode As FormTipoPlantillaCode

#End Region

#End Region
  '*******************************************************************************

  Public ReadOnly Property iPlantilla() As Integer
    Get
      ' The value comes from column 0 of the selected row; SelectedValue is an Object converted
      ' implicitly to Integer, so with no selection (Nothing) this yields 0.
      Return comboTipoPlantilla.SelectedValue
    End Get
  End Property

  Public Sub New(ByVal dSetFuente As DataSet)
    MyBase.New()

    Me.dSetFuente = dSetFuente
    ' The companion's constructor only stores this reference, so creating it before
    ' InitializeComponent works; the controls are touched later, at Load and on the button clicks.
    m_frmCode = New FormTipoPlantillaCode(Me)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    SetResourceKeys()

  End Sub

#Region "Resource Keys"

  ''' <summary>
  ''' Assigns resource key names, not literal text, to the form caption, the label and both buttons.
  ''' </summary>
  Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys


    Try
      ResourceKeyForText = "TextSeleccionDeTipoAviso"


      labelTipoPlantilla.ResourceKeyForText = "TextTipoDeAviso"
      buttonAceptar.ResourceKeyForText = "TextAceptar"
      buttonCancelar.ResourceKeyForText = "TextCancelar"


    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try

  End Sub

#End Region

#Region "Change Language"

  ''' <summary>
  ''' Change Language
  ''' </summary>
  ''' <param name="oMultiLanguage"></param>
  ''' <remarks>
  ''' </remarks>
  Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

    Try
      MyBase.ChangeLanguage(oMultiLanguage)

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try
  End Sub

#End Region

#Region "Form Load"

  ''' <summary>
  ''' The combo is filled here rather than in the constructor, after InitializeComponent has created
  ''' comboTipoPlantilla.
  ''' </summary>
  Private Sub FormTipoPlantilla_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      'cargamos el combo
      m_frmCode.FormAvisosManuales_Load()

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try

  End Sub

#End Region

#Region "Botón Aceptar"

  Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
    Try
      ' The companion sets DialogResult to OK without checking the selection, relying on Load
      ' having already selected the first row.
      m_frmCode.buttonAceptar_Click()

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try
  End Sub

#End Region

#Region "Botón Cancelar"

  Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
    Try
      m_frmCode.buttonCancelar_Click()

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)

    End Try
  End Sub

#End Region


End Class 'FormTipoPlantilla
