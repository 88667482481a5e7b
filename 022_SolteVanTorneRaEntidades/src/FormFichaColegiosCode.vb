' Opens delegation windows on behalf of a colegios form, so that form can hand off its new-office
' menu action and its list double-click. Both paths build a FormFichaDelegaciones, tie it to the
' colegios form's IdEntidad through IdBanco, and show it with OnFormShow. Exceptions that are
' already logged are rethrown unchanged. Any other exception is saved to the remote log and
' replaced by a LogSavedException, so callers only ever receive that type.
Imports SolteVan.TorneRa.Seguridad

Public Class FormFichaColegiosCode

#Region " Campos privados "

   ''' <summary>
   ''' Owning form, supplying IdEntidad, the delegations dataset, the list view and OnFormShow.
   ''' </summary>
   Private m_frmFichaColegios As FormFichaColegios

   Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"

   Private Const TABLA_DELEGACIONES As String = "Delegaciones"

#End Region 

#Region " Constructores "
   Public Sub New(ByVal frm As FormFichaColegios)

      m_frmFichaColegios = frm
      
   End Sub
#End Region

#Region " Métodos privados "

	''' <summary>
	''' The parameterless constructor opens the delegation window as a new record, which leaves its
	''' edit menus enabled.
	''' </summary>
	Friend Sub MenuNuevaOficina()
      Dim frmBancos As FormFichaDelegaciones

      Try
          frmBancos = New FormFichaDelegaciones()

          frmBancos.IdBanco = m_frmFichaColegios.IdEntidad
          m_frmFichaColegios.OnFormShow(frmBancos, False)
      Catch exLog As Generic.Log.LogSavedException
          Throw exLog
      Catch ex As Exception
          Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
          Throw New Generic.Log.LogSavedException
      End Try

   End Sub

#End Region

#Region " Métodos friend "

   Friend Sub WinListViewOficinas_ItemDblClick()

      Dim iId_Entidad As Integer
      Dim frmBancos As FormFichaDelegaciones

      Try
          ' Reads the id from the table row at the same index as the first selected list item.
          ' This assumes list order matches row order. With no selection, Item(0) throws, and the
          ' catch below turns that into a logged LogSavedException.
          iId_Entidad = m_frmFichaColegios.dSetOficinas.Tables(TABLA_DELEGACIONES).Rows(m_frmFichaColegios.WinListViewDelegaciones.SelectedItems.Item(0).Index).Item(CAMPO_ID_ENTIDAD)

          ' Opening by id enables the edit menus only if the id is negative.
          frmBancos = New FormFichaDelegaciones(iId_Entidad)
          frmBancos.IdBanco = m_frmFichaColegios.IdEntidad
          m_frmFichaColegios.OnFormShow(frmBancos, False)
      Catch exLog As Generic.Log.LogSavedException
          Throw exLog
      Catch ex As Exception
          Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
          Throw New Generic.Log.LogSavedException
      End Try

   End Sub

#End Region

End Class
