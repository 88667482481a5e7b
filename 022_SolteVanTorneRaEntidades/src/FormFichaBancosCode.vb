Imports Generic.Log
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Seguridad.Entidades
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Menu and list actions for FormFichaBancos. Errors are logged once here and rethrown as
''' LogSavedException, so the form shows them without logging them again.
''' </summary>
Public Class FormFichaBancosCode

    Private m_frmFichaBancos As FormFichaBancos

    'Tabla Oficinas
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"

    Private Const TABLA_OFICINAS As String = "Oficinas"


    Public Sub New(ByVal frm As FormFichaBancos)
        Me.m_frmFichaBancos = frm
    End Sub


    Friend Sub MenuNuevaOficina()

        Try

            'crea formulario de datosTelefono y le pasa el IdBanco y que es nuevo
            Dim fForm As New FormFichaOficinasBancos
            ' The new branch office is tied to the bank currently open in the form.
            fForm.IdBanco = m_frmFichaBancos.IdEntidad
            m_frmFichaBancos.OnFormShow(fForm, False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuEliminarOficina()

        Try

            ' The selected list item's index is used as a row index into the Oficinas table, so
            ' the list must show rows in table order. With nothing selected, SelectedItems(0)
            ' throws, and the error is logged and rethrown as LogSavedException.
            Dim ooficina As New SolteVan.ComponentesDeServidor.Entidades.Banco

            'recoge el IdEntidad de la oficina que se quiere borrar
            'No es necesario el id de banco aqui como se realizaba en el calsafen
            Dim iId_Entidad As Integer = CType(Me.m_frmFichaBancos.dSetOficinas.Tables(TABLA_OFICINAS).Rows(CInt(Me.m_frmFichaBancos.WinListViewOficinas.SelectedItems(0).Index)).Item(CAMPO_ID_ENTIDAD), Integer)

            'elimina lógicamente la oficina
            ooficina.EliminarOficinaLogicamente(iId_Entidad, EstadoDeUsuario.UsuarioConectado)

            'recarga el dataset de oficinas
            Me.m_frmFichaBancos.CargarDatasetOficinas()

            'carga los datos de las oficinas en los controles
            Me.m_frmFichaBancos.CargarDatasetOficinasEnControles()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub WinListViewOficinas_ItemDblClick()

        ' Same rule as MenuEliminarOficina: the selected item's index must match its row in
        ' Oficinas, and an empty selection throws.
        Try

            'recoge el IdEntidad de la oficina que se quiere visualizar, editar
            Dim iId_Entidad As Integer = CType(Me.m_frmFichaBancos.dSetOficinas.Tables(TABLA_OFICINAS).Rows(CInt(Me.m_frmFichaBancos.WinListViewOficinas.SelectedItems(0).Index)).Item(CAMPO_ID_ENTIDAD), Integer)

            'crea formulario de datosTelefono y le pasa el IdPersonal y que no es nuevo
            Dim fForm As New FormFichaOficinasBancos(iId_Entidad)
            ' Passing the id to the constructor opens an existing office. IdBanco still links it
            ' back to this bank.
            fForm.IdBanco = m_frmFichaBancos.IdEntidad
            m_frmFichaBancos.OnFormShow(fForm, False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
