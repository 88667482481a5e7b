Imports System.Data
Imports System.Data.SqlClient
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.ButtonAdv
Imports Syncfusion.Drawing
Imports SolteVan.EvlaRex.RegistroDocumental

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormLibroOrdenes
        Inherits SolteVan.EvlaRex.RegistroDocumental.FormLibroDeOrdenes

        ''' <summary>
        ''' This stays False unless a constructor sets it. It decides whether the edit menu and
        ''' adding orders are enabled.
        ''' </summary>
        Private m_bInExpedienteNegativo As Boolean
#Region "Constructor"
        Public Sub New()
            '//En este constructor decimos que no hay expediente de libro negativo
            MyBase.New()
            ' The parameterless constructor always enables editing and adding orders.
            Me.m_bInExpedienteNegativo = True
            Me.DoInit()
        End Sub


        Public Sub New(ByVal iIdExpediente As Integer, ByVal CodigoExpediente As String, ByVal CodigoArchivoExpediente As String, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String)
            '//EN ESTE CONSTRUCTOR elegimos llamar al constructor padre del tipo expediente 1 y 3
            MyBase.New(iIdExpediente, CodigoExpediente, CodigoArchivoExpediente, dTableColegiados, dTableEncargantes, sTitulo, sSituacion)
            ' Only a negative file id enables editing and adding; zero or a positive id, for
            ' example 0 or 125, leaves both disabled.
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
            Me.RecordNavigationControlLOrdenes.AllowAddNew = Me.m_bInExpedienteNegativo
        End Sub

#End Region

    End Class
End Namespace
