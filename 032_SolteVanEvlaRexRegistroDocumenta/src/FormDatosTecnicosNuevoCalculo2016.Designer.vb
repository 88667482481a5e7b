Partial Class FormDatosTecnicosNuevoCalculo2016
    Inherits Gui.Forms.WinForm

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents labelTrabajoDe As Gui.Forms.WinLabel
    Friend WithEvents labelTramiteMunicipal As Gui.Forms.WinLabel
    Public WithEvents ComboFaseDocumentacion As Gui.Forms.WinComboBox
    Friend WithEvents LabelFase As Gui.Forms.WinLabel
    Friend WithEvents GroupBoxDatosNoEdificacion As Gui.Forms.WinGroupBox
    Friend WithEvents ComboBoxUsocaracteristico As Gui.Forms.WinComboBox
    Friend WithEvents LabelUsoCararcteristico As Gui.Forms.WinLabel
    Friend WithEvents TextBoxEdificabilidad As Gui.Forms.WinTextBox
    Friend WithEvents labelEdificabilidad As Gui.Forms.WinLabel
    Friend WithEvents TextboxSuperficiebruta As Gui.Forms.WinTextBox
    Friend WithEvents LabelSuperficieBruta As Gui.Forms.WinLabel
    Friend WithEvents textboxVolumenDemolicion As Gui.Forms.WinTextBox
    Friend WithEvents labelVolumenDemolicion As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabeInfo As Gui.Forms.WinLinkLabel
    Friend WithEvents checkboxDocumentacionParcialVisada As Gui.Forms.WinCheckBox
    Friend WithEvents picIconoAyuda As Gui.Forms.WinPictureBox
    Friend WithEvents LabelSuperficiesModificadas As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabelUsos As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelEliminarLinea As Gui.Forms.WinLinkLabel
    Friend WithEvents CheckBoxRequerimientoMunicipal As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxHayElementosSoloEnvolvente As Gui.Forms.WinCheckBox
    Friend WithEvents LinkLabelSoloEnvolvente As Gui.Forms.WinLinkLabel
    Friend WithEvents GridSuperficies As Gui.Forms.WinDataGrid
    Friend WithEvents LabelNumeroViviendas As Gui.Forms.WinLabel
    Friend WithEvents labelPem As Gui.Forms.WinLabel
    Friend WithEvents txtNumeroViviendas As Gui.Forms.WinTextBox
    Friend WithEvents txtPEM As Gui.Forms.WinTextBox
    Friend WithEvents txtNumeroViviendasAfectadas As Gui.Forms.WinTextBox
    Friend WithEvents labelNumeroViviendasAfectadas As Gui.Forms.WinLabel
    Friend WithEvents panelBotones As SolteVan.EvlaRex.PanelRedondo
    Public WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents groupboxsuperficies As Gui.Forms.WinGroupBox
    Friend WithEvents groupDatos As Gui.Forms.WinGroupBox
    Friend WithEvents GroupBoxTiposModificaciones As Gui.Forms.WinGroupBox
    Friend WithEvents LabelSuperficie As Gui.Forms.WinLabel
    Friend WithEvents txtSuperficie As Gui.Forms.WinTextBox
    Friend WithEvents GroupBoxComplejidad As Gui.Forms.WinGroupBox

    Friend WithEvents txtCdvFinal As Gui.Forms.WinTextBox
    Friend WithEvents labelMotivo As Gui.Forms.WinLabel

    Property IdExpediente() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iIdExpediente = value
        End Set
    End Property

    Property IdDocumento() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdDocumento
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iIdDocumento = value
        End Set
    End Property

    Property ExpedienteCodigo() As String
        Get
            Return Me.m_sExpedienteCodigo
        End Get
        Set(ByVal value As String)
            Me.m_sExpedienteCodigo = value
        End Set
    End Property

    Property IdTituloDocumento() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdTipoDocumentoTitulo
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iIdTipoDocumentoTitulo = value
        End Set
    End Property

    Property IdTipoTrabajo() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdTipoTrabajoDocumento
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iIdTipoTrabajoDocumento = value
        End Set
    End Property

    Property EnvioCompleto() As Integer
        Get
            Return Me.m_oFrmCode.m_iEnvioCompleto
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iEnvioCompleto = value
        End Set
    End Property

    Property TipoFormato() As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Return Me.m_oFrmCode.m_iFormatoDocumento
        End Get
        Set(ByVal value As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)
            Me.m_oFrmCode.m_iFormatoDocumento = value
        End Set
    End Property

    Property DelegacionTramite() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdDelegacionTramite
        End Get
        Set(ByVal value As Integer)
            Me.m_oFrmCode.m_iIdDelegacionTramite = value
        End Set
    End Property

    ReadOnly Property FechaEntradaDocumento() As Date
        Get
            If Not Me.m_oFrmCode.m_dSetDatosTecnicos Is Nothing AndAlso Not Me.m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento") Is Nothing AndAlso Me.m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows.Count > 0 Then
                Return Me.m_oFrmCode.m_dSetDatosTecnicos.Tables("Documento").Rows(0).Item("fecha_entrada")
            Else
                Return "01/01/1900"
            End If
        End Get
    End Property


End Class
