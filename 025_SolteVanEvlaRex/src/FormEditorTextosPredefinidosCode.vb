' Drives the form that edits predefined texts. It fills the type combo from a cached table in the
' current language, prefills the name and type when the form already holds a text, and saves the
' body as plain text or HTML through the server component. A LogSavedException passes through
' unchanged; any other exception is logged remotely once and replaced by a LogSavedException, so
' no error is logged twice. GuardarTexto and Imprimir show the default error message instead of
' rethrowing.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms

Public Class FormEditorTextosPredefinidosCode
    ''' <summary>
    ''' El dataset con los tipos
    ''' </summary>
    Private m_dSetTiposTextos As DataSet
    ''' <summary>
    ''' formulario
    ''' </summary>
    Private m_frm As FormEditorTextosPredefinidos
    ''' <summary>
    ''' La tabla de los tipos de textos predefinidos
    ''' </summary>
    Private Const TIPOS_TEXTOS_PREDEFINIDOS As String = "TIPOS_Textos_Predefinidos"
    ''' <summary>
    ''' constructor
    ''' </summary>
    Public Sub New(ByVal frm As FormEditorTextosPredefinidos)
        Try
            m_frm = frm
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub FormEditorTextosPredefinidos_Load()
        Try
            ' The combo must be bound first, or setting SelectedValue below would have no row to
            ' select.
            Call CargarComboTipos()
            ' An empty NombreTexto means a new text, so the fields stay blank; otherwise the combo
            ' selects the stored type id.
            If m_frm.NombreTexto <> "" Then
                m_frm.WinTextBoxNombre.Text = m_frm.NombreTexto
                m_frm.WinComboBoxTipos.SelectedValue = m_frm.IdTipoTexto
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Graba el texto en la base de datos
    ''' </summary>
    Friend Sub GuardarTexto(ByVal iFormato As Integer)
        Dim oTexto As SolteVan.ComponentesDeServidor.TextosPredefinidos
        Dim sTexto As String
        Dim bModificaTipo As Boolean
        Try

            ' Format 1 takes the editor's body text and 2 its HTML. The same number is cast to
            ' TiposFormatoTexto when saving, so both must keep the same meaning.
            Select Case iFormato
                Case 1
                    sTexto = m_frm.GetBodyText()
                Case 2
                    sTexto = m_frm.GetHTML()
            End Select

            oTexto = New ComponentesDeServidor.TextosPredefinidos()
            'comprobar campos obligatorios
            If ComprobarCamposObligatorios() Then
                'si es texto nuevo 
                If m_frm.IdTexto = -1 Then
                    'compruebo que no exisita ya
                    If Not oTexto.ExisteNombreDeTextoPredefinido(m_frm.WinTextBoxNombre.Text, CInt(m_frm.WinComboBoxTipos.SelectedValue)) Then
                        oTexto.GrabarNuevoTexto(m_frm.WinTextBoxNombre.Text, sTexto, CInt(m_frm.WinComboBoxTipos.SelectedValue), CType(iFormato, ComponentesDeServidor.TiposFormatoTexto), EstadoDeUsuario.UsuarioConectado)
                        ' From now on the form edits the stored text (its name is unique within the type).
                        For Each dRow As DataRow In oTexto.GetNombreDeTextosPredefinidos(CInt(m_frm.WinComboBoxTipos.SelectedValue)).Tables("Textos").Rows
                            ' The new id is found by reloading the names for the selected type and
                            ' matching the typed name with plain string equality, which is
                            ' case-sensitive.
                            If dRow("nombre").ToString() = m_frm.WinTextBoxNombre.Text Then m_frm.TextoGuardado(CInt(dRow("id_texto")), CInt(m_frm.WinComboBoxTipos.SelectedValue))
                        Next
                    Else
                        WinMsgForm.ShowError("Introduzca otro nombre de texto, ese ya existe.")
                    End If
                Else
                    'texto existente
                    bModificaTipo = (m_frm.IdTipoTexto <> CInt(m_frm.WinComboBoxTipos.SelectedValue))
                    If bModificaTipo Then
                        bModificaTipo = True
                    End If
                    ' Both the old type and the combo's type are passed with the flag. For
                    ' example, old type 3 and combo type 5 give True, so the component can move
                    ' the text to the new type.
                    oTexto.ActualizaTextoPredefinido(CInt(m_frm.IdTexto), m_frm.WinTextBoxNombre.Text, sTexto, CType(iFormato, ComponentesDeServidor.TiposFormatoTexto), CInt(m_frm.IdTipoTexto), CInt(m_frm.WinComboBoxTipos.SelectedValue), bModificaTipo)
                    ' The form now records the combo's type, so the next save compares against the
                    ' type just stored.
                    m_frm.TextoGuardado(CInt(m_frm.IdTexto), CInt(m_frm.WinComboBoxTipos.SelectedValue))

                End If
            End If
        Catch ex As LogSavedException
            ' Errors already logged deeper are only shown to the user. Because nothing is
            ' rethrown, the form stays open after a failed save.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Finally
            oTexto = Nothing
        End Try
    End Sub

    Friend Sub Imprimir()
        Try
            m_frm.PrintHTML()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub CargarComboTipos()
        Dim oCacheCli As CacheBDCliente
        Try
            oCacheCli = New CacheBDCliente()

            m_dSetTiposTextos = Nothing
            ' Each load starts from an empty DataSet. DameTablaEnIdioma fills it with the type
            ' table in ResourcesPool.ActualLanguage.
            m_dSetTiposTextos = New DataSet()

            oCacheCli.DameTablaEnIdioma(m_dSetTiposTextos, TIPOS_TEXTOS_PREDEFINIDOS, "Id_Tipo_Texto", ResourcesPool.ActualLanguage)


            m_frm.WinComboBoxTipos.DataSource = m_dSetTiposTextos.Tables(TIPOS_TEXTOS_PREDEFINIDOS)
            m_frm.WinComboBoxTipos.DisplayMember = "Nombre"
            ' The value path is qualified with the table name. SelectedValue then yields
            ' Id_Tipo_Texto, which the save code converts with CInt, while users see Nombre.
            m_frm.WinComboBoxTipos.ValueMember = "TIPOS_Textos_Predefinidos.Id_Tipo_Texto"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCacheCli = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' metodo encargado de comprobar que se han introducido los campos obligatorios
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bOk As Boolean
        Try
            bOk = True
            ' A missing name or a missing type both give one generic missing-data message and
            ' False. GuardarTexto then skips the save without further notice.
            If String.IsNullOrEmpty(m_frm.WinTextBoxNombre.Text) Then
                bOk = False
            Else
                If m_frm.WinComboBoxTipos.SelectedValue Is Nothing Then
                    bOk = False
                End If
            End If
            If Not bOk Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If
            Return bOk
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
End Class
