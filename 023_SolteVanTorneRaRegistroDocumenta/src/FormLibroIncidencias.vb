Imports SolteVan.EvlaRex.RegistroDocumental

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormLibroIncidencias
        Inherits SolteVan.EvlaRex.RegistroDocumental.FormLibroDeIncidencias

        ''' <summary>
        ''' This stays False unless a constructor sets it. It decides whether the edit menu and
        ''' adding entries are enabled.
        ''' </summary>
        Private m_bInExpedienteNegativo As Boolean
#Region "Constructor"
        Public Sub New()
            '//En este constructor decimos que no hay expediente de libro negativo
            MyBase.New()
            ' The parameterless constructor always enables editing and adding entries.
            Me.m_bInExpedienteNegativo = True
            Me.DoInit()
        End Sub


        Public Sub New(ByVal iIdExpediente As Integer, ByVal CodigoExpediente As String, ByVal CodigoArchivoExpediente As String, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String, ByVal sMunicipio As String)
            '//EN ESTE CONSTRUCTOR elegimos llamar al constructor padre del tipo expediente 1 y 3
            MyBase.New(iIdExpediente, CodigoExpediente, CodigoArchivoExpediente, dTableEncargantes, sTitulo, sSituacion, sMunicipio)
            ' Only a negative file id enables editing and adding; zero or a positive id leaves
            ' both disabled.
            If iIdExpediente < 0 Then Me.m_bInExpedienteNegativo = True
            Me.DoInit()
        End Sub

        ''' <summary>
        ''' This runs after MyBase.New, so the inherited menu and navigation control already exist
        ''' when they are set.
        ''' </summary>
        Private Sub DoInit()
            '//Si está en expediente negativo permitimos que el miembro de addnew del navigationacontrolincidencias y menuEditar de la barra de tareas
            '//esté activo
            Me.WinMenuEditarDatos.Enabled = Me.m_bInExpedienteNegativo
            Me.RecordNavigationControlIncidencias.AllowAddNew = Me.m_bInExpedienteNegativo
        End Sub

#End Region
    End Class
End Namespace
