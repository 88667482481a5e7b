Imports Gui.Forms
Imports Generic

#Region "FormPrintPreview"
''' <summary>
''' Print preview that gives the settings dialog the caller's PrinterSettings and Allow flags,
''' while keeping each document's own paper size.
''' </summary>
Public Class FormPrintPreviewEvlaRex

    '##############################
    ' Atributos de la clase
    '##############################
#Region "Atributos de la clase"

    Private m_oPrinterSettings As System.Drawing.Printing.PrinterSettings
    Private m_OldPrintSettings As System.Drawing.Printing.PrinterSettings

    Private m_bAllowMargins As Boolean
    Private m_bAllowPrinter As Boolean
    Private m_bAllowOrientation As Boolean
    Private m_bAllowPaper As Boolean

#End Region

    '##############################
    ' Properties
    '##############################
#Region "Properties"
    ''' <summary>Obtiene las PrinterSettings seleccionadas</summary>
    Public ReadOnly Property OldPrinterSettings() As System.Drawing.Printing.PrinterSettings
        Get
            ' Settings last applied in OnShowPrinterSettings. Nothing until that method has
            ' run.
            Return m_OldPrintSettings
        End Get
    End Property

#End Region

    '##############################
    ' Constructores
    '##############################
#Region "Constructores de la clase"                                          'Constructor con parámetros
    ''' <summary>
    ''' The settings passed here are shown in the dialog. Without them, the document's settings
    ''' are adopted the first time the dialog is shown.
    ''' </summary>
    Public Sub New(ByRef oPrinterSettings As System.Drawing.Printing.PrinterSettings, ByVal bAllowPrinter As Boolean, ByVal bAllowPaper As Boolean, ByVal bAllowMargins As Boolean, _
                   ByVal bAllowOrientation As Boolean)
        MyBase.New()

        m_oPrinterSettings = oPrinterSettings
        m_bAllowMargins = bAllowMargins
        m_bAllowOrientation = bAllowOrientation
        m_bAllowPaper = bAllowPaper
        m_bAllowPrinter = bAllowPrinter

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal bAllowPrinter As Boolean, ByVal bAllowPaper As Boolean, ByVal bAllowMargins As Boolean, _
                  ByVal bAllowOrientation As Boolean)
        MyBase.New()

        m_bAllowMargins = bAllowMargins
        m_bAllowOrientation = bAllowOrientation
        m_bAllowPaper = bAllowPaper
        m_bAllowPrinter = bAllowPrinter
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

    ''' <funcionamiento>Sobrecarga que asigna la impresora definida en los perfiles
    ''' de usuario a la hora de realizar la previsualización, cosa 
    ''' que por defecto no se hace en el componente de previsualización</funcionamiento>
    Protected Overrides Sub OnShowPrinterSettings(ByVal oDocument As System.Drawing.Printing.PrintDocument)

        Try

            ' Kept in the field, so later calls reuse these settings and do not read from the
            ' document again.
            If m_oPrinterSettings Is Nothing Then
                m_oPrinterSettings = oDocument.PrinterSettings
            End If

            ' Saved before the base call so the document can be given these settings back
            ' afterwards.
            m_OldPrintSettings = m_oPrinterSettings

            m_oSettingsDialog.PrinterSettings = m_oPrinterSettings
            m_oSettingsDialog.AllowPrinter = m_bAllowPrinter
            m_oSettingsDialog.AllowPaper = m_bAllowPaper
            m_oSettingsDialog.AllowOrientation = m_bAllowOrientation
            m_oSettingsDialog.AllowMargins = m_bAllowMargins
            'Mantenemos el tamaño predefinido de papel, sobre todo
            'para los documentos que requieren papel especial
            m_oSettingsDialog.PageSettings.PaperSize = oDocument.DefaultPageSettings.PaperSize
            ' Must stay after all the assignments above, so the base call sees the configured
            ' dialog.
            MyBase.OnShowPrinterSettings(oDocument)
            ' The document always ends with the saved settings, whatever the base call
            ' assigned.
            oDocument.PrinterSettings = m_OldPrintSettings

        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

End Class

#End Region
