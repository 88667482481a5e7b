' Holds the logic behind FormGestionVisado: a click on a data row of the read-only grid, in one of
' the middle columns, reads the expediente and documento ids from the current row, builds a
' FormDocumento for them and raises FormShow so the owning form can display it. The form must be
' passed to the constructor first, because every method reaches the grid through it. Unexpected
' exceptions are written to the remote log and rethrown as LogSavedException, so the form only
' shows the message.
Option Strict On
Option Explicit On

Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Log
Imports Generic.Resources
Imports Syncfusion.Windows.Forms

Imports System.ComponentModel.Design
Imports Soltevan.TorneRa.RegistroDocumental


Public Class FormGestionVisadoCode

#Region "Declaraciones"

    Dim m_frm As FormGestionVisado
    Dim m_iIdExpediente As Int32
    Dim m_iIdDocumento As Int32

    ''' <summary>
    ''' Column names by position: members take consecutive values from 0, so Fecha_visado is 6, Peso
    ''' is 14 and Cachear is 28.
    ''' </summary>
    Private Enum Columnas
        id_expediente = 0
        id_documento
        Id_Objeto_Unico_WorkFlow
        Id_Proceso
        Ultima_Entrega
        Fecha_Entrada

        Fecha_visado
        Fecha_Correccion
        Documento_Codigo
        Antecedente
        Titulo_Documento
        Titulo_Expediente
        Ubicacion
        Colegiado
        Peso
        Id_Entidad_Visador
        enviocompleto
        Incidencias
        preparado
        Rev_Administrativa
        CFO_Rev
        Dilix_Infor
        Ultima_Modificacion_Fecha
        prioridad
        id_domicilio
        EnRevision
        Rev_Adm_Imagen
        Cacheado
        Cachear
    End Enum


#End Region


#Region "Eventos"
    Friend WinMenuIrAFicha As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuCompendiar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuVerCompendio As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuEditar As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Raised by IrAlDocumento with the new document form and True as the second argument;
    ''' FormGestionVisado handles it.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

#End Region

    Friend Sub New(ByVal frm As FormGestionVisado)
        Try
            ' Every later method reads the grid and sets the cursor through this reference, so the
            ' owning form must not be Nothing.
            m_frm = frm
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '''<summary>
    ''' Evento single click SortDataGrid
    ''' </summary>
    Friend Sub GridGestionVisado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try

            ' Clicks open a document only while the grid is not in edit mode, so clicks made while
            ' editing cells do not open anything.
            If Not m_frm.GridGestionVisado.EnableEdit Then
                With m_frm.GridGestionVisado
                    ' Row 0 is skipped, and the current cell's column, not the clicked one, must
                    ' lie from 6 to 14. For example, clicking row 3 while the current cell is in
                    ' column 10 opens the document, while column 5 or 15 does nothing.
                    If e.RowIndex > 0 AndAlso .CurrentCell.ColIndex > 5 And .CurrentCell.ColIndex < 15 Then

                        m_frm.Cursor = Cursors.WaitCursor
                        IrAlDocumento()

                        m_frm.Cursor = Cursors.Default
                    End If
                End With
            End If
        Catch ex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '''<summary>
    ''' Abre el documento de la fila seleccionada
    ''' </summary>
    Friend Sub IrAlDocumento()
        Try
            Dim iIdExpediente As Int32
            Dim iIdDocumento As Int32
            With m_frm.GridGestionVisado

                ' Nothing happens when the grid has no records or when the current row index is -1
                ' or 0.
                If .Binder.RecordCount > 0 Then
                    If .CurrentCell.RowIndex <> (-1) And .CurrentCell.RowIndex <> 0 Then
                        ' Columns 1 and 2 of the current row are read as the expediente and
                        ' documento ids; CInt throws on a value it cannot convert, which the catch
                        ' below logs and rethrows as LogSavedException.
                        iIdExpediente = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)
                        iIdDocumento = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)

                        Dim frm As New FormDocumento(iIdExpediente, iIdDocumento)
                        ' Displaying the form is left to the FormShow handler.
                        RaiseEvent FormShow(frm, True)

                    End If
                End If
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
