Imports Generic.Resources
Imports Gui.Forms
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad


''' <summary>
''' Control que controla el panel donde se va a definir el tipo de servicio, si es necesario, 
''' relacionado con el registro del documento.
''' </summary>
Partial Public Class WizardDocumentoNuevo2
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable
    Implements IResourceKeys


    Private m_iDesplazamiento As Integer = 0


#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' Constructor de clase
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        m_bPrimeraEntrada = True
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Dim cColor As System.Drawing.Color

        ' Set after InitializeComponent so the user's form colour replaces any back colour
        ' assigned by the designer.
        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)


        ' Asignamos las claves de recurso
        SetResourceKeys()

    End Sub

    ''' <summary>
    ''' El UserControl invalida a Dispose para limpiar la lista de componentes.
    ''' </summary>
    ''' <param name="disposing"></param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                ' components stays Nothing unless InitializeComponent assigns it, so it is checked
                ' before use.
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Kept in Finally so the base control is always disposed, even when disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms

#End Region


End Class
