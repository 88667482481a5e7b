' Loads and saves a document's technical data for the form in m_oFrm. Saving copies control values
' into row 0 of the technical-data and fee tables in m_dSetDatosTecnicos, creating those rows when
' missing, then sends the whole DataSet to DatosTecnicos.GuardarDatosSupervisionTecnica. Refrescar
' and RefrescarSuperficies rebuild m_dSetDatosTecnicos from the server and must run
' CargaDataSetDatosTecnicos first, because every later step reads the new DataSet.
' CargaDataSetTipos fills the shared lookup DataSet m_dSetTipos, trying the versioned lookup query
' first and retrying without a version filter when that fails. Most methods pass an already logged
' LogSavedException through unchanged, and log any other exception remotely before replacing it
' with a new LogSavedException.
#Region "Imports"

Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports GuiAuxForms = Gui.AuxForms
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports System.Text

#End Region

Partial Public Class FormDatosTecnicosCode

#Region "Declaraciones"
#End Region

#Region "Declaraciones de funciones Public"

#Region "Funciones Nuevas"

#Region "Guardar Datos Tecnicos  -- Nuevas sobrecargas"

  ''' <summary>
  ''' Merges the form's values into the cached DataSet and saves it in one server call. Only row 0
  ''' of each table is used, so each table holds at most one row per document. Any error reaches the
  ''' caller as LogSavedException.
  ''' </summary>
  Private Sub GuardarDatosTecnicosComplejidad()

    Dim oDatosTecnicos As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
    Dim oDoc As New ComponentesDeServidor.RegistroDocumental.Documento

    Try

      If m_bPrecioFijo Or m_bDificultadFija Then
        'En estos casos nos aseguramos que el campo de superficie coincida con la superficie sin porcentaje
        'esto es para arreglar un bug relativo a documentos creados en momentos distintos pero con misma version (ver llamada 748440)
        m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
      End If

      'Flujo de BLP sin datos previos con los nuevos datos
      If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then

        ' A field is assigned only when the stored value differs from the control's DecimalNumber,
        ' so matching fields are left untouched.
        If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") <> m_oFrm.txtNumeroViviendas.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
        End If
        If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") <> m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
        End If
        If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") <> m_oFrm.txtPEM.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") = m_oFrm.txtPEM.DecimalNumber
        End If
        If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") <> m_oFrm.txtSuperficie.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
        End If
      Else

        ' A new row receives only these four columns. Every other column keeps the table's
        ' default.
        Dim r As DataRow = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).NewRow

        r.Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
        r.Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
        r.Item("Pem") = m_oFrm.txtPEM.DecimalNumber
        r.Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
        m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Add(r)
      End If

      'Tabla Documento_Honorarios
      'Comprobar viene Documento_Honorarios. Si ya existe asignamos
      If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then

        ' Difficulty and price, both initial and final, come from the txtCdv/txtPrecio controls
        ' and their "Final" counterparts, using the same compare-then-assign rule as above.
        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") <> m_oFrm.txtCdv.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
        End If

        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") <> m_oFrm.txtCdvFinal.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
        End If

        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") <> m_oFrm.txtPrecio.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
        End If

        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") <> m_oFrm.txtPrecioFinal.DecimalNumber Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber
        End If

        ' Reference and final fees are cleared to DBNull on every save of an existing row. Any
        ' non-null value stored there is dropped, and the DataSet keeps no fee amounts.
        If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") Is DBNull.Value Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") = DBNull.Value
        End If

        If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") Is DBNull.Value Then
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") = DBNull.Value
        End If

        ' OrElse short-circuits, so the <> comparison is never evaluated against a DBNull
        ' Id_Motivo. A combo with no selection then stores DBNull rather than Nothing.
        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") Is DBNull.Value OrElse _
          m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue Then
          If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = DBNull.Value
          Else
            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
          End If
        End If

      Else

        ' A new fee row is keyed by the current m_iIdExpediente and m_iIdDocumento, and its fee
        ' amounts start as DBNull, matching what the update branch enforces.
        Dim r As DataRow = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).NewRow

        r.Item("Id_Expediente") = m_iIdExpediente
        r.Item("Id_Documento") = m_iIdDocumento
        r.Item("Honorarios_Referencia") = DBNull.Value
        r.Item("Honorarios_Finales") = DBNull.Value
        r.Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
        r.Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
        r.Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
        r.Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber


        ' With no motive selected, the column gets DBNull, the same as the update branch does.
        If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
          r.Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
        Else
          r.Item("Id_Motivo") = DBNull.Value
        End If


        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Add(r)

      End If

      ' The recalculation happens after both tables are filled. Row 0's Superficie therefore holds
      ' the control's earlier value, unless the fixed-price/difficulty branch already set the
      ' control to CalculaSuperficie().
      m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()

      ' The entire DataSet goes to the server together with the connected user. The server call
      ' decides which rows and tables are written.
      oDatosTecnicos.GuardarDatosSupervisionTecnica(m_iIdExpediente, m_iIdDocumento, m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)

      ' Only the surfaces table has its changes accepted. Rows in the other tables keep their
      ' Added/Modified state after a successful save.
      m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).AcceptChanges()

    Catch ex As LogSavedException

      ' An exception that is already logged passes through without being logged a second time.
      Throw ex

    Catch ex As Exception

      ' Any other exception is logged remotely, and the caller receives only a fresh
      ' LogSavedException.
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

      oDatosTecnicos = Nothing
      oDoc = Nothing

    End Try

  End Sub

#Region "Funciones aceptar"

  ''' <summary>
  ''' Brings the surface data in line with what the grid shows by calling the reform-column method
  ''' first and the normative-review-column method second. Failures surface as LogSavedException.
  ''' </summary>
  Private Sub ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()

    Dim r As DataRow

    Try

      'Cambiaremos los valores del dataset para actualizarlos en función de la visualización del grid
      MostrarOcultarColumnaGridEsReforma()

      MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()


    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    End Try

  End Sub

#End Region


#End Region

  ''' <summary>
  ''' Shows the basic-project notice only outside TORNERA and while the scoring is
  ''' unconfirmed.
  ''' </summary>
  Private Sub Mensajes()

    Dim oDoc As Documento

    Try

      'Para el bloque final no se necesita el aviso
      If Not ComponentesDeServidor.Constantes.TORNERA And Not m_bBaremacionConfirmada Then

        ' Both title IDs 83 and 84 are checked here. The branches below show a notice only for two
        ' of the four combinations.
        If m_oFrm.IdTituloDocumento = 83 Or m_oFrm.IdTituloDocumento = 84 Then 'Proyecto Básico o de ejecucion

          oDoc = New Documento

          ' If title 84 is open and the file already has a basic/execution document, the "exists"
          ' notice appears. If title 83 is open and none exists, the "does not exist" notice
          ' appears. The other two cases show nothing.
          If oDoc.bComprobarSiExisteDocumentosConIdTitulos(m_iIdExpediente, TiposDocumentoTitulo.ProyectoBasicoOEjecucion) Then
            'Mensaje
            If m_oFrm.IdTituloDocumento = 84 Then
              WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageExisteProyectoBasico"))
              ' The form is repainted after the modal message closes.
              m_oFrm.Refresh()
            End If
          Else
            If m_oFrm.IdTituloDocumento = 83 Then
              WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExisteProyectoBasico"))
              m_oFrm.Refresh()
            End If
          End If

        End If

      End If

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally
      oDoc = Nothing

    End Try

  End Sub


#End Region

  ''' <summary>
  ''' Reloads everything the form shows, in order: the DataSet, plant types on the first run only,
  ''' usage tables, surface transformation, the grid, the controls, the technical data, and finally
  ''' the confirmation and fixed-value checks. m_bRefrescando is true for the whole run.
  ''' </summary>
  Friend Sub Refrescar()

    Dim oCache As New CacheBDCliente

    Try

      ' ResumeLayout is reached only when every step succeeds. The Finally block resets only
      ' m_bRefrescando.
      m_oFrm.SuspendLayout()
      m_bRefrescando = True

      'Evitamos la funcion de comprobar comprobar margen, ya que vamos a modificar datos
      'desde BBDD para asociar con la bbdd actual
      m_bComprobarMargenSeguridad = False

      ' This must run first, because it replaces m_dSetDatosTecnicos with a new DataSet that every
      ' later step reads.
      CargaDataSetDatosTecnicos()

      If Not m_bFormLoad Then
        ' Plant types are loaded only on the first refresh, filtered by the document's entry
        ' date. This needs a document row with a non-null Fecha_Entrada.
        oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, dbCmdSelectPlantasVigentesSegunFecha(ResourcesPool.ActualLanguage, CDate(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada"))))
      End If

      ' Usage tables are loaded and surfaces transformed before CargarGridSuperficies, so the grid
      ' is built from the transformed data.
      CargaUsosDocumento()
      CargaUsosVivienda()
      TransformaDataSetSuperficies()

      CargarGridSuperficies()
      RellenarControles()
      CargaDatosTecnicos()
      ' The confirmation and fixed-value checks run after the controls are filled, so they act on
      ' the reloaded values.
      ComprobarConfirmacionBaremacion()
      ComprobarConfirmacionDatosEconomicosYVisado()
      ComprobarComplejidadYPrecioFijos()
      m_oFrm.ResumeLayout()

      'Al realizar la carga el comportamiento en el grid
      'debe ser el mismo que al cargar la pantalla por primera vez
      'Como el grid está vacío, el fuera de rango se quedará en 0
      m_iIdSuperficie = 0
      ' From here on, later refreshes skip the plant types load above.
      m_bFormLoad = True

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

      ' m_bRefrescando is cleared even when a step throws. m_bComprobarMargenSeguridad stays False
      ' after this method.
      m_bRefrescando = False

    End Try

  End Sub


  'usado para volver a hacer una consulta del dataset y actualizar los datos de superficies
  Friend Sub RefrescarSuperficies()

    ' Runs only the DataSet reload, usage loads, transformation and grid rebuild from Refrescar.
    ' Plant types, controls, technical data, checks and the refresh flags are left unchanged.
    Try

      m_oFrm.SuspendLayout()

      CargaDataSetDatosTecnicos()

      CargaUsosDocumento()
      CargaUsosVivienda()
      TransformaDataSetSuperficies()


      CargarGridSuperficies()
      m_oFrm.ResumeLayout()

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

    End Try

  End Sub

#End Region

#Region "Funciones Privadas"

#Region "Carga"

  ''' <summary>
  ''' Replaces m_dSetDatosTecnicos with the server's document-and-surfaces DataSet for the current
  ''' file, document and language, and caches the document's title type.
  ''' </summary>
  Private Sub CargaDataSetDatosTecnicos()
    Dim oParcSup As DatosTecnicos
    Try
      m_dSetDatosTecnicos = New DataSet

      oParcSup = New DatosTecnicos
      ' The empty DataSet created just above is discarded here. Only the server's result is kept.
      m_dSetDatosTecnicos = oParcSup.GetDocumentoSuperficies(m_iIdExpediente, m_iIdDocumento, ResourcesPool.ActualLanguage)

      ' This needs at least one row in the document table. An empty table throws, and the caller
      ' receives LogSavedException.
      m_iIdTipoDocumentoTitulo = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("id_tipo_documento_titulo")

    Catch ex As LogSavedException
      Throw ex

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally
      oParcSup = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Builds m_dSetTipos from scratch and fills the motive and singular-element combos. Its tables
  ''' are filtered by m_oCalculoComplejidad.ID_VERSION_TIPOS only when the coefficients table has an
  ''' id_version column.
  ''' </summary>
  Private Sub CargaDataSetTipos()
    Dim i As Integer
    Dim oCache As New CacheBDCliente
    Dim sQueryTipos As String
    Dim oParcSup As DatosTecnicos
    Dim bExisteVersion As Boolean

    Try

      m_dSetTipos = New DataSet

      oCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)
      CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos, Nothing)

      oCache.DameTabla(m_dSetTipos, TABLA_TIPOS_COEFICIENTES)

      ' Version support is detected from the schema of the cached coefficients table, not from any
      ' setting.
      If m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Columns.Contains("id_version") Then
        bExisteVersion = True
      End If


      Try
        'Buscamos el uso si O es el uso general 00  para resolver la desaparición de los usos de las nuevas versiones
        If bExisteVersion Then
          ' With a version the query is built for ID_VERSION_TIPOS. Otherwise, and whenever the
          ' versioned load throws, it is built with -1.
          sQueryTipos = sQueryTiposUsos(m_oCalculoComplejidad.ID_VERSION_TIPOS)
          oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_USO, sQueryTipos) 'Tipos_Uso para combo de usos
        Else
          sQueryTipos = sQueryTiposUsos(-1)
          oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_USO, sQueryTipos) 'Tipos_Uso para combo de usos
        End If
      Catch ex As Exception
        sQueryTipos = sQueryTiposUsos(-1)
        oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_USO, sQueryTipos) 'Tipos_Uso para combo de usos
      End Try

      ' m_lUsos maps each Nombre_Corto to its Id_Uso. A repeated short name makes Collection.Add
      ' throw, and the outer handler turns that into LogSavedException.
      m_lUsos = New Collection

      For i = 0 To m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows.Count - 1
        m_lUsos.Add(m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows(i).Item("Id_Uso"), CType(m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows(i).Item("Nombre_Corto"), String), Nothing, Nothing)
      Next

      'CALIFICACIONES :: tabla con calificaciones y tabla con elementos singulares necesitan el ID_VERSION
      Try
        If bExisteVersion Then
          ' The version filter is concatenated into the filter text, and rows are ordered by
          ' ordinal. Any failure falls back to loading all versions.
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular", ResourcesPool.ActualLanguage, "Tipos_Elementos_Singulares.id_version=" & m_oCalculoComplejidad.ID_VERSION_TIPOS, "ordinal")
        Else
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular", ResourcesPool.ActualLanguage, "", "ordinal")
        End If
      Catch ex As Exception 'Carga de elementos singualres sin versión. Para solucionar el problema de uso de desarrollo para determinadas plantas.
        oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular", ResourcesPool.ActualLanguage, "", "ordinal")
      End Try

      ' The combo is filled from whichever singular-element table loaded, versioned or not.
      CargarCombo(TABLA_TIPOS_ELEMENTOS_SINGULARES, "Nombre", "Tipos_Elementos_Singulares.Id_Elemento_Singular", Me.m_oFrm.cmbElementosSingulares, Me.m_dSetTipos, Nothing)

      oParcSup = New DatosTecnicos
      ' Partial-documentation types are added to the same m_dSetTipos by the server component.
      oParcSup.GetTiposDocumentacionParcial(m_dSetTipos, ResourcesPool.ActualLanguage)

      Try
        If bExisteVersion Then
          ' Partial reforms are ordered by Fecha_Inicial, with the same versioned-then-unversioned
          ' fallback.
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial", ResourcesPool.ActualLanguage, "Tipos_Reformas_Parciales.id_version=" & CStr(m_oCalculoComplejidad.ID_VERSION_TIPOS), "Tipos_Reformas_Parciales.Fecha_Inicial")
        Else
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial", ResourcesPool.ActualLanguage, "", "Tipos_Reformas_Parciales.Fecha_Inicial")
        End If
      Catch ex As Exception
        oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial", ResourcesPool.ActualLanguage, "", "Tipos_Reformas_Parciales.Fecha_Inicial")
      End Try

      ' Formats are loaded without a version filter and without a retry. A failure here aborts the
      ' whole load as LogSavedException.
      oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_FORMATOS, "Id_Formato", ResourcesPool.ActualLanguage, "", "TIPOS_Formatos.Id_Formato")


      Try
        If bExisteVersion Then
          ' Installation reforms follow the same versioned-then-unversioned pattern, ordered by
          ' their ID.
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_Instalacion", ResourcesPool.ActualLanguage, "Tipos_Reformas_Parciales_Instalaciones.id_version=" & CStr(m_oCalculoComplejidad.ID_VERSION_TIPOS), "Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_Instalacion")
        Else
          oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_Instalacion", ResourcesPool.ActualLanguage, "", "Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_Instalacion")
        End If
      Catch ex As Exception
        oCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_Instalacion", ResourcesPool.ActualLanguage, "", _
                                 "Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_Instalacion")
      End Try

    Catch ex As LogSavedException
      Throw ex

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally
      oCache = Nothing
      oParcSup = Nothing
    End Try
  End Sub

#Region "QUERIES"

  ''' <summary>
  ''' Builds the SQL for plant types in the given language that are valid on the entry date. Both
  ''' date bounds are strict. For entry day D, a type starting on D is excluded, a type starting
  ''' before D with no end is included, and a type ending on D is excluded.
  ''' </summary>
  Public Function dbCmdSelectPlantasVigentesSegunFecha(ByVal iIdioma As Integer, ByVal dtFechaEntrada As DateTime) As String

    Dim oSqlB As StringBuilder

    Try
      oSqlB = New StringBuilder

      oSqlB.Append("SELECT T.id_Tipo_Planta, I.nombre ")
      oSqlB.Append("FROM Tipos_Baremacion_Plantas T ")
      oSqlB.Append("INNER JOIN Tipos_Baremacion_Plantas_Idiomas I ON T.Id_Tipo_Planta = I.Id_Tipo_Planta ")
      ' The language ID is concatenated as a number. The dates are formatted as literals by the
      ' DBCache database's QueryLiteral.
      oSqlB.Append(" WHERE id_Idioma = " & iIdioma & " ")
      oSqlB.Append(" AND ")
      ' The outer parentheses group both date conditions, so the OR on Fecha_Final applies only
      ' within the date test and not to the language filter.
      oSqlB.Append("(( Fecha_Inicial < " & _
                   Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
      oSqlB.Append(" AND( Fecha_Final is NULL ")
      oSqlB.Append(" OR Fecha_Final > " & _
                   Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")
      oSqlB.Append(" ORDER BY T.id_Tipo_Planta")

      Return oSqlB.ToString

    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    Finally
      oSqlB = Nothing
    End Try

  End Function

#End Region

#End Region

#Region "Checks"

#Region "Comprubas Si Viviendas o PEM son Obligatorios"

  ''' <summary>
  ''' Joins the first three columns of the tipología's first row, with nulls treated as empty, and
  ''' returns True when the joined text starts with the configured prefix. For example, "1", null
  ''' and "2" join to "12", which matches prefix "1". No rows or no setting give False.
  ''' </summary>
  Private Function bCompruebaEsObligatorioNumViviendasSegunTipologia(ByVal id_tipologia As Integer) As Boolean

    Dim dSetTipos As DataSet
    Dim oCache As CacheBDCliente
    Dim Tipologia0 As String
    Dim TipologiaComparar As String
    Dim bEsObligatorio As Boolean

    Try

      dSetTipos = New DataSet
      oCache = New CacheBDCliente

      ' The lookup goes into a local DataSet and does not touch m_dSetTipos.
      oCache.DameTablaSelect(dSetTipos, TIPOS_EXPEDIENTES_TIPOLOGIAS, sQueryTiposDeTipologia(id_tipologia))
      If Not dSetTipos Is Nothing AndAlso dSetTipos.Tables(0).Rows.Count > 0 Then
        Tipologia0 = IsNull(dSetTipos.Tables(0).Rows(0).Item(0), "").ToString & IsNull(dSetTipos.Tables(0).Rows(0).Item(1), "").ToString & IsNull(dSetTipos.Tables(0).Rows(0).Item(2), "").ToString
        TipologiaComparar = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS)
        If Not TipologiaComparar Is Nothing Then
          ' If the configured prefix is longer than the joined text, the check returns False.
          If Tipologia0.StartsWith(TipologiaComparar, StringComparison.Ordinal) Then
            bEsObligatorio = True
          End If
        End If
      End If

      Return bEsObligatorio

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

      oCache = Nothing

    End Try

  End Function

  ''' <summary>
  ''' Returns True only when the configured title list is present and non-blank and the query finds
  ''' the given title among the listed ones. Otherwise no query runs, or it finds nothing, and the
  ''' result is False.
  ''' </summary>
  Private Function bCompruebaEsObligatorioViviendasSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean

    Dim dsetTipos As DataSet
    Dim oCache As CacheBDCliente
    Dim sIdTipoDocTitulos As String
    Dim bEsObligatorio As Boolean

    Try

      dsetTipos = New DataSet
      oCache = New CacheBDCliente


      'TIPOS DOCUMENTOS
      sIdTipoDocTitulos = System.Configuration.ConfigurationSettings.AppSettings(TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS)

      If sIdTipoDocTitulos <> "" Then
        oCache.DameTablaSelect(dsetTipos, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnTipos(CStr(idTipoDocumentoTitulo), sIdTipoDocTitulos))

        If Not dsetTipos Is Nothing AndAlso dsetTipos.Tables(0).Rows.Count > 0 Then bEsObligatorio = True
      End If

      Return bEsObligatorio

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

      oCache = Nothing

    End Try

  End Function

  ''' <summary>
  ''' PEM is mandatory by default. The result becomes False only when the title appears in the
  ''' configured "PEM not mandatory" list, which is the reverse of the dwellings check above.
  ''' </summary>
  Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean

    Dim dsetTipos As DataSet
    Dim oCache As CacheBDCliente

    Try

      Dim bEsObligatorio As Boolean = True
      dsetTipos = New DataSet
      oCache = New CacheBDCliente

      'TIPOS DOCUMENTOS
      Dim sIdTipoDocTitulos As String = ""

      sIdTipoDocTitulos = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO)

      If sIdTipoDocTitulos <> "" Then
        oCache.DameTablaSelect(dsetTipos, "TIPOS_Documentos_Titulos_Pem_Obligatorio", sQueryEstaIdTipoDocumentoTituloEnIdTipos(CStr(idTipoDocumentoTitulo), sIdTipoDocTitulos))

        ' A single matching row is enough to make PEM optional.
        If Not dsetTipos Is Nothing AndAlso dsetTipos.Tables(0).Rows.Count > 0 Then bEsObligatorio = False
      End If

      Return bEsObligatorio

    Catch ex As LogSavedException

      Throw ex

    Catch ex As Exception

      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException

    Finally

      oCache = Nothing

    End Try

  End Function

#End Region

#End Region


#End Region


End Class
