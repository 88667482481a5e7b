' Answers yes/no and flag questions about a document's works (trabajos): whether a selected
' partial reform has a fixed difficulty, whether required surfaces exist, whether technical data
' and difficulty are filled in, what may be edited, and whether the document type approves
' technically without a visa. Most checks load rows from "DBCentral" or a lookup table into a
' fresh DataSet, then filter in memory with DataTable.Select. The Sub methods take the works
' DataTable by reference, add Byte flag columns and fill them row by row. Because
' DataColumnCollection.Add rejects a duplicate name, each of these Subs can run only once on a
' given table. Every method shares one error pattern: a LogSavedException is rethrown unchanged,
' and any other exception is logged and replaced by a new LogSavedException, so an error already
' logged deeper down is not logged twice.
Imports Generic
Imports System
Imports Generic.Log
Imports System.Data
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log.Server
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Security.Cryptography
Imports SolteVan.ComponentesDeServidor.Internet
Imports Generic.Reports


Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable


#Region "Dar de alta / modificar Datos del Documento"

    ''' <summary>
    ''' Returns True when at least one row of dtReformasParciales has Valor = 1 and its reform type
    ''' has a non-null Dificultad_Fija. A Nothing or empty table returns False without querying.
    ''' Example: rows (Id 3, Valor 1) and (Id 5, Valor 0), where type 3 has Dificultad_Fija set,
    ''' give a count of 1 and so True.
    ''' </summary>
    Private Function bReformaParcialSoloDificultadFija(ByVal dtReformasParciales As DataTable) As Boolean
        Try
            Dim iCantidad As Integer = 0
            If dtReformasParciales IsNot Nothing AndAlso dtReformasParciales.Rows.Count > 0 Then
                Dim dsReformaParcial As New DataSet
                Dim dbCmdDocumentoReformasParciales As IDbCommand
                dbCmdDocumentoReformasParciales = Consultas.dbCmdSelectTiposReformasParciales
                ' All partial-reform types are loaded once before the loop, so each input row is
                ' matched in memory rather than with its own query.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumentoReformasParciales, dsReformaParcial, "TiposReformasParciales")

                Dim drTipoReformaParcial As DataRow
                For Each drItem As DataRow In dtReformasParciales.Rows
                    ' Select(...)(0) takes the first matching type row. If an Id_Reforma_Parcial
                    ' has no type row, indexing the empty array throws, and the catch below logs
                    ' it and raises LogSavedException.
                    drTipoReformaParcial = dsReformaParcial.Tables(0).Select("Id_Reforma_Parcial = " & drItem("Id_Reforma_Parcial"))(0)
                    If drItem("Valor") = 1 AndAlso drTipoReformaParcial("Dificultad_Fija") IsNot DBNull.Value Then
                        iCantidad += 1
                    End If
                Next
            End If

            ' Only whether the count is above zero matters to the caller, not the count itself.
            Return iCantidad > 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#Region "Rellenar Tabla con los Datos Introducidos"

    ''' <summary>
    ''' True when the document has at least one surface row (the surfaces query is passed 2 as its
    ''' third argument), or has a singular element whose id_elemento_singular is 14 or 15.
    ''' </summary>
    Private Function bDocumentoTieneSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Try
            Dim dsSuperficies As New DataSet
            Dim dbCmdSuperficies As IDbCommand
            dbCmdSuperficies = Consultas.dbCmdSelectDocumentoSuperficies(iIdExpediente, iIdDocumento, 2)
            ' Both queries fill the same DataSet as separately named tables, and the condition
            ' below looks each one up by name.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSuperficies, dsSuperficies, "DocumentoSuperficies")
            dbCmdSuperficies = Consultas.dbCmdSelectDocumentoElementosSingulares(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSuperficies, dsSuperficies, "DocumentoElementosSingulares")
            ' Uses Or rather than OrElse, so all three tests are evaluated. Example: no surface
            ' rows, plus singular elements with ids 7 and 15, makes the third Select return one
            ' row, so the result is True.
            If (dsSuperficies IsNot Nothing AndAlso dsSuperficies.Tables.Count > 0) AndAlso _
                ((dsSuperficies.Tables("DocumentoSuperficies").Rows.Count > 0) Or _
                (dsSuperficies.Tables("DocumentoElementosSingulares").Select("id_elemento_singular=" & (14).ToString).Length > 0) Or _
                (dsSuperficies.Tables("DocumentoElementosSingulares").Select("id_elemento_singular=" & (15).ToString).Length > 0)) Then
                Return True
            Else
                Return False
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Same shape as bDocumentoTieneSuperficies but uses the new-calculation surfaces query only.
    ''' Any returned row makes the result True.
    ''' </summary>
    Private Function bDocumentoTieneTrabajosSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Try
            Dim dsSuperficies As New DataSet
            Dim dbCmdSuperficies As IDbCommand
            dbCmdSuperficies = Consultas.dbCmdSelectDocumentoSuperficiesNuevoCalculo(iIdExpediente, iIdDocumento, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSuperficies, dsSuperficies, "TrabajosSuperficies")
            If (dsSuperficies IsNot Nothing AndAlso dsSuperficies.Tables.Count > 0 AndAlso dsSuperficies.Tables("TrabajosSuperficies").Rows.Count > 0) Then
                Return True
            Else
                Return False
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Passes when surfaces are not required. When they are, it passes only if
    ''' bDocumentoTieneSuperficies finds surfaces or elements 14/15. When
    ''' bDocumentoRequiereSuperficies returns False, no surface queries run at all.
    ''' </summary>
    Public Function bCompruebaSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Try
            If bDocumentoRequiereSuperficies(iIdExpediente, iIdDocumento) Then
                If bDocumentoTieneSuperficies(iIdExpediente, iIdDocumento) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region



#End Region

#Region "Datos Tecnicos"
    ''' <summary>
    ''' Builds the technical-data object for the document's entry date. When its calculation needs
    ''' technical data, returns True only if the first Honorarios row has a non-null dificultad
    ''' above 0. When no technical data is needed, returns True.
    ''' </summary>
    Public Function bCompruebaTrabajoDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oDatosTecnicos As New DatosTecnicos
        Dim oDAtosTec As Object
        Dim dsDocumentoInfoDatosTecnicosTiposModificaciones As DataSet
        Dim bTieneDatoTecnicoDificultad As Boolean
        Try
            ' oDAtosTec is typed Object, so CalculoNecesitaDatosTecnicos is resolved by late
            ' binding at run time. Unlike WebCeCompruebaHayTrabajoDatosTecnicos, a Date.MinValue
            ' entry date is passed through unchanged.
            oDAtosTec = oDatosTecnicos.InstanciaClaseDatosTecnicos(Nothing, iIdExpediente, iIdDocumento, CDate(DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "fecha_entrada")))
            If oDAtosTec.CalculoNecesitaDatosTecnicos Then
                dsDocumentoInfoDatosTecnicosTiposModificaciones = DameDocumentoInfoDatosTecnicosTiposModificaciones(iIdExpediente, iIdDocumento)

                ' An empty Honorarios table, or a null or zero dificultad, leaves the flag at its
                ' default False.
                If dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows.Count > 0 Then
                    If (Not dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows(0)("dificultad") Is DBNull.Value) AndAlso (dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows(0)("dificultad") > 0) Then
                        bTieneDatoTecnicoDificultad = True
                    End If
                End If
            Else
                bTieneDatoTecnicoDificultad = True
            End If
            Return bTieneDatoTecnicoDificultad

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Devuelve 0 no requiere datosTecnicos
    ''' Devuelve 1 requiere datostenicos pero no hay dificultad
    ''' Devuelve 2 requiere dificultad 
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdTrabajo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function WebCeCompruebaHayTrabajoDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer) As Byte
        ' Unlike bCompruebaTrabajoDatosTecnicos, this grades the result from the dificultad_final
        ' column, and it falls back to the current time when there is no entry date.
        Dim oDatosTecnicos As New DatosTecnicos
        Dim oDAtosTec As Object
        Dim dsDocumentoInfoDatosTecnicosTiposModificaciones As DataSet
        Dim bTeinedatoTecnico As Byte
        Try
            Dim dFechaEntrada As Date = CDate(DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "fecha_entrada"))
            ' An entry date that converts to Date.MinValue is treated as missing, so the
            ' technical-data class is chosen as of now.
            If (dFechaEntrada.Equals(Date.MinValue)) Then
                dFechaEntrada = Now
            End If
            oDAtosTec = oDatosTecnicos.InstanciaClaseDatosTecnicos(Nothing, iIdExpediente, iIdTrabajo, dFechaEntrada)
            If oDAtosTec.CalculoNecesitaDatosTecnicos Then
                ' Set to 1 before the honorarios are read, so a missing Honorarios row or a null
                ' or zero dificultad_final leaves 1. Example: dificultad_final 0 gives 1, and 3.5
                ' gives 2.
                bTeinedatoTecnico = 1
                dsDocumentoInfoDatosTecnicosTiposModificaciones = DameDocumentoInfoDatosTecnicosTiposModificaciones(iIdExpediente, iIdTrabajo)

                If dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows.Count > 0 Then
                    If (Not dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows(0)("dificultad_final") Is DBNull.Value) AndAlso (dsDocumentoInfoDatosTecnicosTiposModificaciones.Tables("Honorarios").Rows(0)("dificultad_final") > 0) Then
                        bTeinedatoTecnico = 2
                    End If
                End If
            Else
                bTeinedatoTecnico = 0
            End If
            Return bTeinedatoTecnico

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Adds four flag columns to dTableTrabajos and fills them for every row from the calculation
    ''' method and from WebCeCompruebaHayTrabajoDatosTecnicos. Each row is queried with the
    ''' parameter iIdExpediente together with that row's own id_trabajo.
    ''' </summary>
    Private Sub CompruebaTrabajoEditarDatosTecnicosPrecioRequerido(ByVal iIdExpediente As Integer, ByRef dTableTrabajos As DataTable)
        Dim dsDocumento As New DataSet
        Dim drTrabajo As DataRow
        Dim oTables As New TablasTipos
        Dim oDAtosTec As New DatosTecnicos
        Dim bRequiereDatosTecnicos As Byte
        Try
            ' Added without a type, so this column holds strings. The later < 0 comparison
            ' converts the stored text back to a number through late binding.
            dTableTrabajos.Columns.Add("Id_Tipo_Calculo")
            dTableTrabajos.Columns.Add("SeRequiere_IntroducirDatosTecnicos", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("Datos_Tecnicos_Precio_Pendientes", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("Requiere_Superficies", Type.GetType("System.Byte"))

            For Each drTrabajo In dTableTrabajos.Rows
                ' Rows whose id_expediente is 8 get calculation type 1 directly, per the inline
                ' reason, instead of asking the calculation guide.
                If Not drTrabajo("id_expediente") = 8 Then
                    drTrabajo("Id_Tipo_Calculo") = oDAtosTec.WebceDameMetodoCalculoGuia(drTrabajo)
                Else
                    drTrabajo("Id_Tipo_Calculo") = 1 'porque es renovacion
                End If

                ' A negative calculation type clears all three flags and skips the technical-data
                ' and surface queries for that row.
                If drTrabajo("Id_Tipo_Calculo") < 0 Then
                    drTrabajo("SeRequiere_IntroducirDatosTecnicos") = 0
                    drTrabajo("Datos_Tecnicos_Precio_Pendientes") = 0
                    drTrabajo("Requiere_Superficies") = 0
                    drTrabajo("Datos_Tecnicos_Precio_Pendientes") = 0
                Else
                    bRequiereDatosTecnicos = WebCeCompruebaHayTrabajoDatosTecnicos(iIdExpediente, drTrabajo("id_trabajo"))
                    ' Maps the 0/1/2 result onto two flags: 0 gives (0, 0), 1 gives (1, 1), and 2
                    ' gives (1, 0).
                    drTrabajo("SeRequiere_IntroducirDatosTecnicos") = IIf(bRequiereDatosTecnicos > 0, 1, 0)
                    drTrabajo("Datos_Tecnicos_Precio_Pendientes") = IIf(bRequiereDatosTecnicos = 1, 1, 0) 'pone precio pendiente si le falta la dificultad final
                    drTrabajo("Requiere_Superficies") = 0
                    ' A row marked Es_Trabajo_Modificado_Correcion_Basica = 1 never requires
                    ' surfaces, whatever its work type.
                    If Not drTrabajo("Es_Trabajo_Modificado_Correcion_Basica") = 1 AndAlso oDAtosTec.bCompruebaTrabajoRequiereSuperficies(drTrabajo("Id_tipo_Trabajo")) Then
                        drTrabajo("Requiere_Superficies") = 1
                    End If
                    ' An id_estado of 3 or more clears the pending-price flag even when difficulty
                    ' is missing; a null id_estado leaves the flag as computed. Example: result 1
                    ' with id_estado 4 ends with pending price 0.
                    If Not drTrabajo("id_estado") Is DBNull.Value Then
                        If drTrabajo("id_estado") >= 3 Then
                            drTrabajo("Datos_Tecnicos_Precio_Pendientes") = 0
                        End If
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Trabajos se puede editar cosas, como envio administracion, estudio,..."
    ''' <summary>
    ''' The wizard lookup table is loaded once here and handed to
    ''' bCompruebaTipoTrabajoPermiteCambioTramite for every row, which reloads it only when given
    ''' Nothing.
    ''' </summary>
    Private Sub CompruebaTrabajoEditarTipoTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dTableTrabajos As DataTable)
        Dim dsDocumento As New DataSet
        Dim drTrabajo As DataRow
        Dim oTables As New TablasTipos
        Dim dTableTiposWizardDocumentosGruposTematicos As DataTable
        Try
            dTableTrabajos.Columns.Add("SePuede_EditarTipoTramite", Type.GetType("System.Byte"))
            dTableTiposWizardDocumentosGruposTematicos = oTables.DameTabla(dsDocumento, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            For Each drTrabajo In dTableTrabajos.Rows
                ' A closed delivery (entrega_cerrada other than 0) always gets
                ' SePuede_EditarTipoTramite = 0.
                If drTrabajo("entrega_cerrada") = 0 Then
                    drTrabajo("SePuede_EditarTipoTramite") = IIf(bCompruebaTipoTrabajoPermiteCambioTramite(dTableTiposWizardDocumentosGruposTematicos, drTrabajo("id_tipo_trabajo"), drTrabajo("id_tipo_grupo_tematico"), drTrabajo("id_tipo_autorizacion_municipal"), drTrabajo("id_tipo_fase"), drTrabajo("id_tipo_tramite")), 1, 0)
                    ' Overrides a permitted change: a presented work in
                    ' PendienteModificacionTecnica whose id_tipo_tramite is 0 cannot change
                    ' procedure. A null presentado skips this override.
                    If ((Not drTrabajo("presentado") Is DBNull.Value) AndAlso drTrabajo("presentado") = 1) AndAlso drTrabajo("id_Estado_interno") = Constantes.EstadosDocumento.PendienteModificacionTecnica AndAlso drTrabajo("id_tipo_tramite") = 0 Then
                        drTrabajo("SePuede_EditarTipoTramite") = 0
                    End If


                Else
                    drTrabajo("SePuede_EditarTipoTramite") = 0
                End If
                'si la entrega no esta cerrada finestra se puede editar
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Reads Solo_Modificados for the given document title and returns True only when it equals 1;
    ''' any other value returns False.
    ''' </summary>
    Private Function bCompruebaTrabajoSoloModificaciones(ByVal iIdTipoDocumento As Integer) As Boolean
        Dim dtTipoDocumento As DataSet = New DataSet
        Dim sWhere As String
        Dim oTables As New TablasTipos

        Try
            sWhere = "id_tipo_documento_titulo=" + iIdTipoDocumento.ToString
            If Utilidades.DameValorCampoEnTabla("Tipos_Documentos_Titulos", "Solo_Modificados", sWhere) = 1 Then
                Return True
            End If
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Runs the procedure check and the modification check first, then adds the administration and
    ''' study flags. Together the three steps add five columns, so this may be called only once per
    ''' table. iIdTrabajo is passed on as the iIdDocumento argument.
    ''' </summary>
    Private Sub CompruebaTrabajoSePuedeEditarCampos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByRef dTableTrabajos As DataTable)
        Dim dsDocumento As New DataSet
        Dim drTrabajo As DataRow
        Dim oTables As New TablasTipos
        Try
            CompruebaTrabajoEditarTipoTramite(iIdExpediente, iIdTrabajo, dTableTrabajos)
            CompruebaTrabajoEditarTipoModificacion(iIdExpediente, iIdTrabajo, dTableTrabajos)
            dTableTrabajos.Columns.Add("SePuede_EditarEnvioAdministracion", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_EditarSoloDatosEstudio", Type.GetType("System.Byte"))
            For Each drTrabajo In dTableTrabajos.Rows
                drTrabajo("SePuede_EditarEnvioAdministracion") = 0
                ' DataTable column lookups ignore case, so the two spellings of
                ' convenio_administracion refer to the same column. Tables without that column
                ' keep the flag at 0.
                If dTableTrabajos.Columns.Contains("convenio_Administracion") Then
                    If drTrabajo("convenio_administracion") = 1 Then
                        drTrabajo("SePuede_EditarEnvioAdministracion") = 1
                    End If
                End If
                ' Every row is allowed to edit study-only data, with no condition.
                drTrabajo("SePuede_EditarSoloDatosEstudio") = 1
            Next


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' For open deliveries, a work may be edited as new unless its type is a title marked
    ''' solo_modificados=1. It may be edited as modified unless its type is 219 or a final-work
    ''' certificate type. Example: a solo_modificados type other than 219 gets new = 0 and modified
    ''' = 1.
    ''' </summary>
    Private Sub CompruebaTrabajoEditarTipoModificacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dTableTrabajos As DataTable)
        Dim dsDocumento As New DataSet
        Dim drTrabajo As DataRow
        Dim oTables As New TablasTipos
        Dim dTableTiposDocumentosTitulos As DataTable

        Try
            dTableTrabajos.Columns.Add("SePuede_EditarComoTrabajoNuevo", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_EditarComoTrabajoModificado", Type.GetType("System.Byte"))
            ' Only titles with solo_modificados=1 are loaded, so finding a row's type in this
            ' table means the work can only be a modification.
            dTableTiposDocumentosTitulos = oTables.DameTabla(dsDocumento, "Tipos_documentos_titulos", "solo_modificados=1")
            For Each drTrabajo In dTableTrabajos.Rows
                drTrabajo("SePuede_EditarComoTrabajoNuevo") = 0
                drTrabajo("SePuede_EditarComoTrabajoModificado") = 0
                ' Both flags were zeroed above, so a closed delivery keeps 0 for both.
                If drTrabajo("entrega_cerrada") = 0 Then
                    drTrabajo("SePuede_EditarComoTrabajoNuevo") = IIf(dTableTiposDocumentosTitulos.Select("id_tipo_documento_titulo=" & drTrabajo("id_tipo_trabajo")).Length > 0, 0, 1)
                    If Not drTrabajo("id_tipo_trabajo") = 219 AndAlso Not Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(drTrabajo("id_tipo_trabajo")) Then
                        drTrabajo("SePuede_EditarComoTrabajoModificado") = 1
                    End If
                End If
                'si la entrega no esta cerrada finestra se puede editar
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' True only when a wizard row matches all four keys, the procedure type is 0, the work is not
    ''' a basic correction, and the first match's visado is non-null and equal to 0. Every other
    ''' case returns False.
    ''' </summary>
    Private Function bCompruebaTipoTrabajoRequiereDatosTecnicos(ByVal dTableTiposWizardDocumentosGruposTematicos As DataTable, ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdTipoAutorizacionMunicipal As SolteVan.ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal, ByVal iIdTipoFase As SolteVan.ComponentesDeServidor.Constantes.tiposFases, ByVal iTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite, ByVal bEsCorrecionBasica As Boolean) As Boolean
        Dim drwCurrent() As DataRow
        Dim dsDocument As New DataSet
        Dim oTables As New TablasTipos

        Try
            ' Callers may pass a preloaded table to avoid reloading it for each row, or pass
            ' Nothing to have it loaded here.
            If dTableTiposWizardDocumentosGruposTematicos Is Nothing Then
                dTableTiposWizardDocumentosGruposTematicos = oTables.DameTabla(dsDocument, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            End If
            drwCurrent = dTableTiposWizardDocumentosGruposTematicos.Select("id_tipo_documento_titulo=" & iIdTipoTrabajo & " And  id_tipo_grupo_tematico= " & iIdTipoGrupoTematico & " And id_tipo_autorizacion_municipal=" & iIdTipoAutorizacionMunicipal & " And id_tipo_fase =" & iIdTipoFase)
            If drwCurrent.Length > 0 Then
                If iTipoTramite = 0 And Not bEsCorrecionBasica Then
                    If Not IsDBNull(drwCurrent(0)("visado")) AndAlso drwCurrent(0)("visado") = 0 Then
                        Return True
                    End If
                End If
                Return False
            End If
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' With no matching wizard row, the procedure cannot be changed. With a match, it can be
    ''' changed unless visado_obrigatorio or rexistro_obrigatorio equals 1 on the first match.
    ''' </summary>
    Private Function bCompruebaTipoTrabajoPermiteCambioTramite(ByVal dTableTiposWizardDocumentosGruposTematicos As DataTable, ByVal iIdTipoTrabajo As Integer, ByVal iIdTipoGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos, ByVal iIdTipoAutorizacionMunicipal As SolteVan.ComponentesDeServidor.Constantes.tiposAutorizacionMunicipal, ByVal iIdTipoFase As SolteVan.ComponentesDeServidor.Constantes.tiposFases, ByVal iTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite) As Boolean
        Dim drCurrent() As DataRow
        Dim dsDocument As New DataSet
        Dim oTables As New TablasTipos

        Try
            If dTableTiposWizardDocumentosGruposTematicos Is Nothing Then
                dTableTiposWizardDocumentosGruposTematicos = oTables.DameTabla(dsDocument, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            End If
            drCurrent = dTableTiposWizardDocumentosGruposTematicos.Select("id_tipo_documento_titulo=" & iIdTipoTrabajo & " And  id_tipo_grupo_tematico= " & iIdTipoGrupoTematico & " And id_tipo_autorizacion_municipal=" & iIdTipoAutorizacionMunicipal & " And id_tipo_fase =" & iIdTipoFase)
            If drCurrent.Length > 0 Then
                If drCurrent(0)("visado_obrigatorio") = 1 Or drCurrent(0)("rexistro_obrigatorio") = 1 Then
                    Return False
                End If
                Return True
            End If
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Returns False only when the document type's Aprueba_Tecnicamente_No_Visa is 1; null or any
    ''' other value returns True. An empty result makes Rows(0) throw, which is logged and raised as
    ''' LogSavedException.
    ''' </summary>
    Public Function bDocumentoVisa(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim drTipo As DataSet

        Try
            drTipo = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, drTipo, "TiposDocumentosTitulos")
            If drTipo.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") IsNot DBNull.Value AndAlso drTipo.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") = 1 Then
                Return False
            End If
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same test as the workflow-object overload, but looks the type up by expedient and document
    ''' and runs inside the caller's transaction.
    ''' </summary>
    Public Function bDocumentoVisa(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim drTipo As DataSet

        Try
            drTipo = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
            ' Attaching the caller's transaction lets the query run on the same transactional
            ' connection, so it sees that transaction's uncommitted changes.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, drTipo, "TiposDocumentosTitulos")
            If drTipo.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") IsNot DBNull.Value AndAlso drTipo.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") = 1 Then
                Return False
            End If
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Class
