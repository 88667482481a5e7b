' Keeps the case explorer of the main MDI form in step with the forms that edit cases, documents
' and document structures, and sizes the explorer panel or shows the explorer as a floating
' window. Each update handler sends the change to the floating window's control when
' m_frmMeMDI.m_oExplorador exists, and otherwise to the docked UcExploradorExpedientes1. Every
' handler does nothing while the form's Tag is "Closing" or "ClosingTabs". The sizing methods turn
' the width of the screen containing point (0,0) into a panel width, and
' EstablecerTamañosSegunVisibilidadExplorador keeps panel width, visibility and splitter state
' consistent. Unexpected errors are written to the remote log and then either rethrown as
' LogSavedException or shown in a message box.
Imports Gui
Imports Gui.Forms
Imports Generic
Imports SolteVan.EvlaRex
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports TXTextControl
Imports TXTextControl.ReportMail
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.Recursos.IconosMenu
Imports SolteVan.Recursos.Botones
Imports SolteVan.TorneRa

Partial Public Class MDICode

#Region " Métodos privados "





#Region " Explorador expediente "

  '''<summary>
  ''' Método que gestiona el menú ver explorador de expedientes
  ''' </summary>
  Friend Sub MenuVerExploradorExpedientesFlotante()
    ' Records whether the case-code text box of the docked explorer has focus before the panel is
    ' hidden. The floating window can then put focus back in its own matching text box.
    Dim bFocusExplorador As Boolean
    Try
      m_frmMeMDI.Cursor = Cursors.WaitCursor

      Dim iLeft As Integer
      Dim iTop As Integer
      Dim iWidth As Integer

      If m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focused Then
        bFocusExplorador = True
      End If

      ' With a visible, non-empty docked panel, the floating window takes the panel's width and
      ' on-screen position (panel offset plus form offset, 10 left and 30 down). Otherwise it gets
      ' the resolution-based width and sits against the right edge of the client area. For
      ' example, ClientSize.Width 1600, Left 0 and width 393 give iLeft = 1600 + 0 - 393 - 10 =
      ' 1197.
      If m_frmMeMDI.WinPanelExplorador.Visible And m_frmMeMDI.WinPanelExplorador.Width <> 0 Then

        iWidth = m_frmMeMDI.WinPanelExplorador.Width
        iLeft = m_frmMeMDI.WinPanelExplorador.Left + m_frmMeMDI.Left - 10
        iTop = m_frmMeMDI.WinPanelExplorador.Top + m_frmMeMDI.Top + 30

      Else

        iWidth = iDameTamañoInicialExploradorSegunResolucion()
        iLeft = m_frmMeMDI.ClientSize.Width + m_frmMeMDI.Left - iWidth - 10
        iTop = m_frmMeMDI.Top + m_frmMeMDI.WinPanelExplorador.Top + 30
      End If

      'por defecto
      'del maximizado del explorador 'está ocultado el panel para enseñar antes el diseño del explorador flotante mejor
      m_frmMeMDI.WinPanelExplorador.Visible = False
      ' The splitter follows the panel's visibility, so it is disabled here. The next call then
      ' sets the panel width to 0, which is why the current width must already have been read
      ' above.
      m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible
      Me.EstablecerTamañosSegunVisibilidadExplorador(m_frmMeMDI.WinPanelExplorador.Visible)

      If m_frmMeMDI.m_oExplorador Is Nothing Then

        ' The floating form is created only when none exists and receives the docked explorer
        ' control. The handlers below are therefore attached once and not duplicated on later
        ' calls.
        m_frmMeMDI.m_oExplorador = New TorneRa.RegistroDocumental.FormExplorador(m_frmMeMDI.UcExploradorExpedientes1)

        'cargamos el explorador
        m_frmMeMDI.m_oExplorador.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
        m_frmMeMDI.m_oExplorador.ChangeColor()
        m_frmMeMDI.m_oExplorador.KeyPreview = True
        ' Closing the window and clicking its close image both go to CerrarExploradorFlotante. The
        ' dock/undock image goes to CerrarExploradorFlotanteMenuVerOcultarExplorador instead.
        AddHandler m_frmMeMDI.m_oExplorador.Closed, AddressOf CerrarExploradorFlotante
        AddHandler m_frmMeMDI.m_oExplorador.KeyDown, AddressOf ExploradorFlotanteKeyDown

        AddHandler m_frmMeMDI.m_oExplorador.FormShow, AddressOf Me.MostrarFormulario

        'todo lo nuevo que hace que ponga los iconos del maximizado, más el de acoplar o desacoplar el explorador que se mostrará flotante
        AddHandler m_frmMeMDI.m_oExplorador.ButtonImagenCerrarClick, AddressOf CerrarExploradorFlotante
        AddHandler m_frmMeMDI.m_oExplorador.buttonImagenDesacoplaAcoplaExploradorClick, AddressOf CerrarExploradorFlotanteMenuVerOcultarExplorador

        'tamaño y posición
        m_frmMeMDI.m_oExplorador.Left = iLeft
        m_frmMeMDI.m_oExplorador.Width = iWidth
        m_frmMeMDI.m_oExplorador.Top = iTop
        ' Height comes from the docked panel's height minus 10; hiding the panel above changed
        ' only its width.
        m_frmMeMDI.m_oExplorador.Height = (m_frmMeMDI.WinPanelExplorador.Height - 10)

        m_frmMeMDI.m_oExplorador.Show()
        m_frmMeMDI.m_oExplorador.BringToFront()

        ' Focus depends on the docked explorer's mode. In case navigation it goes to the code text
        ' box if that box had focus, and to the tree otherwise. In document-structure navigation
        ' it goes to TreeViewDocs. Any other mode gets no explicit focus.
        If m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.NavegacionPorExpedientes Then
          If bFocusExplorador Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.Focus()

            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
          Else
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.TreeView.Focus()
          End If
        ElseIf m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.NavegacionPorEstructuraDocumental Then
          m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.TreeViewDocs.Focus()
        End If
      Else
        ' An existing floating window is only raised and focused; the position and size computed
        ' above are not applied to it.
        m_frmMeMDI.m_oExplorador.BringToFront()
        m_frmMeMDI.m_oExplorador.Focus()
      End If

    Catch ex As Generic.Log.LogSavedException
      ' A LogSavedException has already been logged, so it passes through unchanged. Any other
      ' exception is logged remotely and replaced by a new LogSavedException, so callers only ever
      ' see that type.
      Throw ex
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    Finally
      ' The wait cursor is reset in Finally, so it is cleared on both success and failure.
      m_frmMeMDI.Cursor = Cursors.Default
    End Try
  End Sub


  ''' <summary>
  ''' Handles a case-update notification. The update goes to the floating explorer when one exists,
  ''' otherwise to the docked one. Layout of the docked control is suspended around the update even
  ''' when the floating one is the target. Errors are shown to the user instead of being propagated.
  ''' </summary>
  Private Sub m_frmExpediente_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)

    Try

      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      ' No tree updates are made while the main form is closing or closing its tabs.
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        ' An id of 0 means there is no case to update, so nothing is done.
        If iIdExpediente <> 0 Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaExpedienteEnExploradorDeExpedientes(iIdExpediente, sExpCod, sCodExpArchivo, dSetExpediente)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.ActualizaExpedienteEnExploradorDeExpedientes(iIdExpediente, sExpCod, sCodExpArchivo, dSetExpediente)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try

  End Sub


#End Region

  ''' <summary>
  ''' Handles a document-update notification. It acts only when both the case id and the document id
  ''' are non-zero; otherwise it follows the same target choice and error handling as the case
  ''' handler.
  ''' </summary>
  Private Sub m_frmDocumento_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetDocumento As DataSet)
    Try

      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        If iIdExpediente <> 0 And iIdDocumento <> 0 Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetDocumento)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.ActualizaDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetDocumento)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Handles a document-structure update. Only the case id must be non-zero, so a document id of 0
  ''' is passed through to the explorer control.
  ''' </summary>
  Private Sub m_frmEstructuraDocumental_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)
    Try

      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        If iIdExpediente <> 0 Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            'proceso específico de estructura sobre el componente explorador
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaEstructuraDocumentalEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetExpediente)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.ActualizaEstructuraDocumentalEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetExpediente)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try
  End Sub


  ''' <summary>
  ''' Selects the tree node matching the form that raised the event. The form name sets the
  ''' attribute type: the four technical-data forms share DatosTecnicos, the economic-data form gets
  ''' DatosEconomicos, the new-incident form gets Incidencia and the structure form gets Documento.
  ''' </summary>
  Private Sub m_frm_FocalizaNodoEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

    Dim iTipoAtributos As EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos

    Try
      ' Any other form name leaves iTipoAtributos at its default 0. The check below then rejects
      ' it, so no node is focused.
      Select Case sFormName
        Case "FormDatosTecnicosEdificacion"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.DatosTecnicos
        Case "FormDatosTecnicos"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.DatosTecnicos
        Case "FormDatosTecnicosOtrosTrabajos"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.DatosTecnicos
        Case "FormObraOficialAportaciones"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.DatosTecnicos
        Case "FormDatosEconomicos"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.DatosEconomicos
        Case "FormIncidenciasDocumentoNuevo"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.Incidencia
        Case "FormEstructuraDocumental"
          iTipoAtributos = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.Documento
      End Select

      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        ' Needs non-zero case and document ids and a mapped attribute type. An empty string is
        ' always passed as the third argument.
        If iIdExpediente <> 0 And iIdDocumento <> 0 And iTipoAtributos <> 0 Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", iTipoAtributos)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", iTipoAtributos)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Removes a document node, identified by case code and document id. Only an empty or Nothing
  ''' code skips the call, because VB string comparison treats Nothing as "". A code made only of
  ''' spaces is still passed on.
  ''' </summary>
  Private Sub m_frmDocumento_EliminaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String)
    Try

      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        If sExpCod <> "" Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.EliminaDocumentoEnExploradorDeExpedientes(sExpCod, iIdDocumento)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.EliminaDocumentoEnExploradorDeExpedientes(sExpCod, iIdDocumento)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Removes a case node by its code. The code is trimmed, so a blank code is skipped. A Nothing
  ''' code makes Trim throw, and that error ends in the generic catch and is shown to the user.
  ''' </summary>
  Private Sub m_frmExpediente_EliminaEnExplorador(ByVal iIdExpediente As Integer, ByVal sCodExp As String)
    Try
      m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
      If Not m_frmMeMDI.Tag = "Closing" And Not m_frmMeMDI.Tag = "ClosingTabs" Then
        If sCodExp.Trim <> "" Then
          If Not m_frmMeMDI.m_oExplorador Is Nothing Then
            m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.EliminaExpedienteEnExploradorDeExpedientes(sCodExp)
          Else
            m_frmMeMDI.UcExploradorExpedientes1.EliminaExpedienteEnExploradorDeExpedientes(sCodExp)
          End If
        End If
      End If
      m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

    Catch ex As Generic.Log.LogSavedException
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorExplorador"), ex.Message)
    End Try
  End Sub


#End Region

#Region " Tamaño Explorador "

  ''' <summary>
  ''' Sets the docked panel width from the width of the display containing point (0,0). Below 1280
  ''' the width is 0 (collapsed), from 1280 to 1439 it is 258, from 1440 to 1679 it is 326, and from
  ''' 1680 up it is 393. For example, a 1366-wide screen gives 258.
  ''' </summary>
  Friend Sub InicializarTamañoExploradorSegunResolucion()

    Dim iMinResolChica As Integer = 1280
    Dim iMinResolMedia As Integer = 1440
    Dim iMinResolGrande As Integer = 1680

    Dim iTamChico As Integer = 258
    Dim iTamMedio As Integer = 326
    Dim iTamGrande As Integer = 393

    Try

      If System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolChica Then
        EstablecerTamañosInicialesExplorador(0)
      ElseIf System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width >= iMinResolChica _
         And System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolMedia Then
        EstablecerTamañosInicialesExplorador(iTamChico)
      ElseIf System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width >= iMinResolMedia _
         And System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolGrande Then
        EstablecerTamañosInicialesExplorador(iTamMedio)
      Else
        EstablecerTamañosInicialesExplorador(iTamGrande)
      End If

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try

  End Sub


  ''' <summary>
  ''' Uses the same thresholds as InicializarTamañoExploradorSegunResolucion, but screens narrower
  ''' than 1280 get 258 instead of 0. The floating explorer therefore always opens with a usable
  ''' width; for example, a 1024-wide screen returns 258.
  ''' </summary>
  Friend Function iDameTamañoInicialExploradorSegunResolucion() As Integer
    '' <summary>
    '' Nos devuelve el tamaño inicial del explorador segun la resolución.
    '' </summary>

    Dim iMinResolChica As Integer = 1280
    Dim iMinResolMedia As Integer = 1440
    Dim iMinResolGrande As Integer = 1680

    Dim iTamChico As Integer = 258
    Dim iTamMedio As Integer = 326
    Dim iTamGrande As Integer = 393

    Try
      ' The screen bounds are re-read for each comparison, so each branch tests the current
      ' display width.
      If System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolChica Then
        'si antes ha tenido un tamaño asignado,y ahora tiene una resolución pequeña es cuando da problemas. Se le asigna el mínimo
        'que sea visible al explorador.
        Return iTamChico

      ElseIf System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width >= iMinResolChica _
         And System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolMedia Then
        Return iTamChico

      ElseIf System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width >= iMinResolMedia _
         And System.Windows.Forms.Screen.GetBounds(New System.Drawing.Point(0, 0)).Width < iMinResolGrande Then
        Return iTamMedio

      Else
        Return iTamGrande

      End If

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try

  End Function

  ''' <summary>
  ''' The value -1 collapses the panel to width 0. Any other value, including 0, is assigned to the
  ''' panel width unchanged.
  ''' </summary>
  Friend Sub EstablecerTamañosInicialesExplorador(ByVal iTamPanelExplorador As Integer)

    Try

      If iTamPanelExplorador = -1 Then
        'indica que hay que cerrar el panel
        m_frmMeMDI.WinPanelExplorador.Width = 0
      Else

        m_frmMeMDI.WinPanelExplorador.Width = iTamPanelExplorador

      End If

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try

  End Sub

  ''' <summary>
  ''' Keeps width, visibility and splitter state consistent. Hiding sets the width to 0 before the
  ''' panel becomes invisible. Showing reassigns the current width, so a panel collapsed earlier
  ''' stays at 0 until something else widens it.
  ''' </summary>
  Friend Sub EstablecerTamañosSegunVisibilidadExplorador(ByVal bVisible As Boolean)

    Dim iTamActual As Integer

    Try

      If bVisible = False Then
        'indica que hay que cerrar el panel
        iTamActual = 0
      Else
        iTamActual = m_frmMeMDI.WinPanelExplorador.Width
      End If

      ' Width is applied before visibility so the panel never becomes visible with a stale size.
      ' For example, False sets width 0, Visible False and a disabled splitter.
      EstablecerTamañosInicialesExplorador(iTamActual)
      m_frmMeMDI.WinPanelExplorador.Visible = bVisible
      m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible

    Catch ex As Generic.Log.LogSavedException
      Throw ex
    Catch ex As Exception
      Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New Generic.Log.LogSavedException()
    End Try

  End Sub

#End Region

End Class
