' Does the work behind FormFirmantesArchivo: it fills the form's signer list view and closes the
' form. The constructor used picks the signature mode. With comma-separated certificate id strings
' the mode is PorDentro: names come from EstructuraDocumental, and a signer is marked signed when
' its certificate id is among the current ones. With a list of entity ids and a signatures table
' the mode is PorFuera: names come from Persona records, and an entity counts as signed when the
' table has a row with its IdEntidad. LoadListViewFirmantes rebuilds both columns and rows on
' every call.
Imports Generic.Log
Imports Gui.Forms
Imports System.Data
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class FormFirmantesArchivoCode
    Private m_frmFormFirmantes As FormFirmantesArchivo
    Private m_sNombreArchivo As String
    Private m_sIdCertificadosDeFirmaActuales As String
    Private m_sIdCertificadosDeFirmaTotales As String
    ''' <summary>
    ''' Delimiter of the certificate id lists. Entries are compared exactly as split, without
    ''' trimming.
    ''' </summary>
    Private Const SEPARADOR_CERTIFICADOS As String = ","
    Private m_oColsFirmantes As ArrayList
    Private m_dtFirmas As DataTable
    ''' <summary>
    ''' Set only by the constructors; it decides which branch of LoadListViewFirmantes fills the
    ''' list.
    ''' </summary>
    Private m_iTipoFirma As ComponentesDeServidor.Constantes.TiposFirma

    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByRef frmFormFirmantes As FormFirmantesArchivo, ByVal sNombreArchivo As String, ByVal sIdCertificadosDeFirmaActuales As String, ByVal sIdCertificadosDeFirmaTotales As String)

        MyBase.New()

        Try

            Me.m_frmFormFirmantes = frmFormFirmantes
            m_sNombreArchivo = sNombreArchivo
            m_sIdCertificadosDeFirmaActuales = sIdCertificadosDeFirmaActuales
            m_sIdCertificadosDeFirmaTotales = sIdCertificadosDeFirmaTotales
            ' Certificate-list mode: m_oColsFirmantes and m_dtFirmas stay Nothing.
            m_iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorDentro

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByRef frmFormFirmantes As FormFirmantesArchivo, ByVal sNombreArchivo As String, ByVal oColsFirmantes As ArrayList, ByVal dtFirmas As DataTable)

        MyBase.New()

        Try
            Me.m_frmFormFirmantes = frmFormFirmantes
            m_sNombreArchivo = sNombreArchivo
            m_oColsFirmantes = oColsFirmantes
            ' Keeps its own copy of the table so later changes by the caller don't alter the
            ' signed marks. Nothing means no entity counts as signed.
            If Not dtFirmas Is Nothing Then
                m_dtFirmas = dtFirmas.Copy
            Else
                m_dtFirmas = Nothing
            End If
            ' Entity mode: the certificate id strings stay Nothing and are not read.
            m_iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorFuera
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "Botón Cerrar"
    Friend Sub WinButtonCerrar_Click()
        Try

            m_frmFormFirmantes.Close()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Metodos Auxiliares"

#Region "Cargar Info Listview"
    ''' <summary>
    ''' Run from the form's Load handler. Failures are logged and rethrown as LogSavedException, and
    ''' the list's redraw is always resumed.
    ''' </summary>
    Friend Sub LoadListViewFirmantes()

        Try

            ' Columns are rebuilt before any rows, so each row's sub-item lands in the second,
            ' signature-state column.
            Me.InicializarColumnasListView()

            ' Suspends redraw while rows are added. The matching EndUpdate sits in Finally so
            ' painting resumes even after an error.
            Me.m_frmFormFirmantes.WinListViewFirmantes.BeginUpdate()

            ' Clearing first keeps repeated loads from duplicating rows.
            If Not Me.m_frmFormFirmantes.WinListViewFirmantes.Items Is Nothing Then Me.m_frmFormFirmantes.WinListViewFirmantes.Items.Clear()

            Dim sNombreCompletoColegiado As String
            Dim sFirmado As String = Resources.ResourcesPool.GetString("TextFirmado")
            Dim sNoFirmado As String = Resources.ResourcesPool.GetString("TextNoFirmado")

            'Generamos los objetos para el tipo firma de colegiado.
            If Me.m_iTipoFirma = ComponentesDeServidor.Constantes.TiposFirma.PorDentro Then
                'Obtenemos los firmantes del archivo
                If Not Me.m_sIdCertificadosDeFirmaTotales Is Nothing Then
                    ' The total list names every expected signer; when it is Nothing the list
                    ' stays empty.
                    Dim oEstructura As New EstructuraDocumental
                    Dim ds As DataSet = oEstructura.DameDatosFirmantesArchivo(Me.m_sIdCertificadosDeFirmaTotales)
                    If Not ds Is Nothing Then
                        ' Only a table named Firmantes is read, and each of its rows must have
                        ' NombreCompletoColegiado and Id_Certificado columns.
                        Dim dt As DataTable = ds.Tables("Firmantes")
                        If Not dt Is Nothing Then
                            Dim objItem As System.Windows.Forms.ListViewItem
                            For Each dr As DataRow In dt.Rows
                                sNombreCompletoColegiado = dr("NombreCompletoColegiado").ToString
                                objItem = Me.m_frmFormFirmantes.WinListViewFirmantes.Items.Add(sNombreCompletoColegiado)
                                ' The current list holds the certificates that have signed. For
                                ' example, with current "3,7" a signer with Id_Certificado 7 shows
                                ' as signed and one with 12 as not signed.
                                If bFicheroYaFirmadoPorCertificado(Me.m_sIdCertificadosDeFirmaActuales, dr("Id_Certificado").ToString) Then
                                    objItem.SubItems.Add(sFirmado)
                                Else
                                    objItem.SubItems.Add(sNoFirmado)
                                End If
                            Next
                        End If
                    End If
                End If
                'Generamos los objetos para el tipo firma de persona
            Else
                If Not Me.m_oColsFirmantes Is Nothing Then
                    Dim oPersona As New ComponentesDeServidor.Entidades.Persona
                    Dim iIdEntidad As Integer
                    Dim ds As DataSet
                    ' Each ArrayList element is converted to Integer as it is read into
                    ' iIdEntidad.
                    For Each iIdEntidad In Me.m_oColsFirmantes
                        ds = New DataSet
                        ds = oPersona.GetPersona(iIdEntidad)

                        ' Entities with no person data are skipped, so the list may have fewer
                        ' rows than there are ids.
                        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                            ' The shown name is Nombre, Apellido1 and Apellido2 joined by single
                            ' spaces.
                            sNombreCompletoColegiado = ds.Tables(0).Rows(0)("Nombre") & " " & ds.Tables(0).Rows(0)("Apellido1") & " " & ds.Tables(0).Rows(0)("Apellido2")
                            Dim objItem As System.Windows.Forms.ListViewItem
                            objItem = Me.m_frmFormFirmantes.WinListViewFirmantes.Items.Add(sNombreCompletoColegiado)
                            If Me.bFicheroYaFirmadoPorEntidad(iIdEntidad) Then
                                objItem.SubItems.Add(sFirmado)
                            Else
                                objItem.SubItems.Add(sNoFirmado)
                            End If
                        End If
                    Next
                End If
            End If

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            Me.m_frmFormFirmantes.WinListViewFirmantes.EndUpdate()
        End Try
    End Sub
#End Region

#Region "Comprobar Si Fichero Firmado por Certificado"
    ''' <summary>
    '''   Funcion que comprueba si el fichero ha sido firmado por este certificado
    ''' </summary>
    ''' <param name="sIdCertificadosDeFirma">Lista con los certificados que han firmado el fichero separados por ","</param>
    ''' <param name="iIdCertificado">Certificado a comprobar</param>
    Private Function bFicheroYaFirmadoPorCertificado(ByVal sIdCertificadosDeFirma As Object, ByVal iIdCertificado As Object) As Boolean
        Try


            Dim aIdCertificadosDeFirma As String()
            Dim bYaFirmado As Boolean = False
            Dim iCont As Integer = 0

            If Not sIdCertificadosDeFirma Is Nothing Then
                ' Splitting on the comma gives the id strings; for example, "3,7,12" becomes "3",
                ' "7" and "12".
                aIdCertificadosDeFirma = sIdCertificadosDeFirma.Split(SEPARADOR_CERTIFICADOS)

                ' Stops at the first match. For id "7" the loop checks "3", then "7", and returns
                ' True after two steps. No match, or a Nothing list, gives False.
                While Not bYaFirmado AndAlso iCont < aIdCertificadosDeFirma.Length
                    bYaFirmado = (iIdCertificado = aIdCertificadosDeFirma(iCont))
                    iCont += 1
                End While
            End If

            Return bYaFirmado

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    '''   Funcion que comprueba si el fichero ha sido firmado por esta entidad
    ''' </summary>
    ''' <param name="iIdEntidad">Entidad a comprobar</param>
    Private Function bFicheroYaFirmadoPorEntidad(ByVal iIdEntidad As Integer) As Boolean
        Try

            If Not Me.m_dtFirmas Is Nothing AndAlso Me.m_dtFirmas.Rows.Count > 0 Then
                ' Builds a filter such as "IdEntidad = 42"; any matching row means the entity has
                ' signed.
                If Me.m_dtFirmas.Select("IdEntidad = " & iIdEntidad).Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region

#Region "Inicializar Columnas"
    ''' <summary>
    '''   Procedimiento que inicializa las columnas del listview de firmantes
    ''' </summary>
    Private Sub InicializarColumnasListView()


        ' Clearing first keeps repeated loads from stacking duplicate columns.
        Me.m_frmFormFirmantes.WinListViewFirmantes.Columns.Clear()

        Dim objNewColumnHeaderColegiado As New System.Windows.Forms.ColumnHeader
        ' The name column is 300 pixels wide; the signature-state column below is 100.
        objNewColumnHeaderColegiado.Width = 300
        objNewColumnHeaderColegiado.Text = Resources.ResourcesPool.GetString("TextColegiado")
        Me.m_frmFormFirmantes.WinListViewFirmantes.Columns.Add(objNewColumnHeaderColegiado)

        Dim objNewColumnHeaderFirma As New System.Windows.Forms.ColumnHeader
        objNewColumnHeaderFirma.Width = 100
        objNewColumnHeaderFirma.Text = Resources.ResourcesPool.GetString("TextEstadoFirma")
        Me.m_frmFormFirmantes.WinListViewFirmantes.Columns.Add(objNewColumnHeaderFirma)

    End Sub
#End Region

#End Region
End Class
