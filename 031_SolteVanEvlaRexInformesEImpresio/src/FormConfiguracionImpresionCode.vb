' Drives a print-configuration form for labels and reports. It loads font, orientation and paper
' type tables plus the saved configurations from the database, draws the chosen layout as a grid
' of labels inside a scaled page panel, and builds an Imprimible print document from the on-screen
' values for preview, for printing or for return on exit. State passes through the wrapped form
' m_ofrm and a few fields: the selected configuration id (-1 when none), the orientation flag, the
' scaled paper size and the clicked start position. The load handler must run first, because it
' fills the type and configuration DataSets that the combo handlers, paper sizing and preview read
' by index. Each method logs any other exception to the remote log and rethrows it as
' LogSavedException, while a LogSavedException already raised passes through unchanged, so callers
' need not log again.
Imports System.Drawing.Printing

Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.InformesEImpresion
Imports Generic.Resources
Imports Gui.Forms
Imports Gui.Aplication
Imports Generic.Databases
Imports Generic.Log
Imports System.Drawing.Drawing2D
Imports Generic.UtilityForms
Imports System.Windows.Forms
Imports SolteVan.EvlaRex

''' <summary>
''' Holds no controls of its own; every handler reads and writes the controls of the
''' FormConfiguracionImpresion given to the constructor.
''' </summary>
Public Class FormConfiguracionImpresionCode

    Private m_ofrm As FormConfiguracionImpresion
    ''' <summary>
    ''' True means vertical: the page panel takes the paper's horizontal size as its width, printing
    ''' sets Landscape to False and a save stores orientation id 2. False swaps the panel sides,
    ''' sets Landscape and stores id 1.
    ''' </summary>
    Private m_bOrientacion As Boolean
    Private m_bFormLoad As Boolean
    ''' <summary>
    ''' Document last built by btImpresionPrevia_Click, AsignarPrintDocument or btImprimir_Click;
    ''' each of them replaces it with a new Imprimible rather than updating the previous one.
    ''' </summary>
    Private m_oImprimible As Imprimible
    ''' <summary>
    ''' Zero-based index, in the panel's control order, of the first label highlighted by
    ''' Pegatina_Click. It stays 0 until a label is clicked and is passed both to every Imprimible
    ''' and to the saved configuration.
    ''' </summary>
    Private PosicionInicial As Integer
    Private storedPageSettings As PageSettings

    ''' <summary>
    ''' Holds the font, orientation and paper tables under the TABLA_ names; it is Nothing until
    ''' CargarTablasDeTipos runs, which comboTipoPapel_SelectedIndexChanged checks before using it.
    ''' </summary>
    Private dSetTipos As DataSet
    ''' <summary>
    ''' Its first table is the bound source of comboConfiguraciones, so a combo SelectedIndex is
    ''' used directly as a row index into it; it is rebuilt as a new DataSet on every reload.
    ''' </summary>
    Private dSetConfiguraciones As DataSet
    ''' <summary>
    ''' Paper width and height in millimetres multiplied by the conversion factor and rounded, so
    ''' 210 becomes 834. They size the page panel and become the custom PaperSize, which .NET reads
    ''' in hundredths of an inch.
    ''' </summary>
    Private m_iTamañoPapelH As Integer
    Private m_iTamañoPapelV As Integer

    ''' <summary>
    ''' -1 marks a new or unselected configuration, which makes a save insert and keeps deletion
    ''' from acting; otherwise it is the id of the configuration loaded from the combo.
    ''' </summary>
    Private m_iIdConfiguracion As Integer
    ''' <summary>
    ''' Last-modification user of the loaded configuration row, compared with the connected user
    ''' before a deletion; empty when nothing is loaded.
    ''' </summary>
    Private m_sUsuario As String

    ''' <summary>
    ''' These table names are both the names passed to the cache loader and the keys under which the
    ''' tables are read back from dSetTipos.
    ''' </summary>
    Private Const TABLA_FUENTES As String = "TIPOS_Configuraciones_Impresion_Fuentes"
    Private Const CAMPO_ID_FUENTE As String = "Id_Fuente"

    Private Const TABLA_ORIENTACIONES As String = "TIPOS_Configuraciones_Impresion_Orientacion"
    Private Const CAMPO_ID_ORIENTACION As String = "Id_Orientacion"

    Private Const TABLA_PAPEL As String = "TIPOS_Configuraciones_Impresion_Papel"
    Private Const CAMPO_ID_PAPEL As String = "Id_Tipo_Papel"

    ''' <summary>
    ''' Each member's ordinal is used as a column index into the configuration rows, so the order
    ''' must match the column order of the table GetConfiguracionesImpresion returns:
    ''' Descripcion_Configuracion is column 4, the combo's display column, and
    ''' Ultima_Modificacion_Usuario is column 20.
    ''' </summary>
    Private Enum ColumnasConfiguracionImpresion
        Id_Configuracion
        Id_Tipo_Configuracion
        Id_Delegacion
        Id_Entidad_Creador_Configuracion
        Descripcion_Configuracion
        Desplazamiento_H
        Desplazamiento_V
        Dimension_H
        Dimension_V
        Numero_Elementos_H
        Numero_Elementos_V
        Localizacion_Primer_Elemento
        Id_Fuente
        Tamaño_Fuente
        Estilo_Fuente
        Id_Tipo_Papel
        Id_Orientacion
        Margen_Superior
        Margen_Izquierdo
        Ultima_Modificacion_Fecha
        Ultima_Modificacion_Usuario
    End Enum

    ' TAMAÑO DEL FORM DE CONFIGURACION EN FUNCION DE SI HAY PANELES MOSTRADOS
    Private Const TamañoFormContraidoX As Integer = 650
    ''' <summary>
    ''' The expanded width and height are applied by OpcionesAvanzadas_Click when the advanced
    ''' groups are shown.
    ''' </summary>
    Private Const TamañoFormExpandidoX As Integer = 864

    Private Const TamañoFormContraidoY As Integer = 160
    Private Const TamañoFormExpandidoY As Integer = 680

    ''' <summary>
    ''' Name of the database provider whose QueryLiteral formats the numbers and the date embedded
    ''' in the paper query.
    ''' </summary>
    Public Const DBPROVIDER_CACHE As String = "DBCache"

    ' SE UTILIZA PARA CONVERTIR LOS VALORES DE MILIMETROS A PIXELES
    Private Const dfactorConversion As Double = 3.973

    ''' <summary>
    ''' Keeps only the form; nothing is loaded until FormConfiguracionPegatinas_Load is called.
    ''' </summary>
    Public Sub New(ByVal frm As FormConfiguracionImpresion)
        m_ofrm = frm
    End Sub


    ''' <summary>
    ''' Draws a preview of the printed text in millimetres: a filled sheet rectangle, then for each
    ''' row of the first content table its title at x = 10 mm and its content shifted right by that
    ''' title's measured width. Row i sits at y = (font size / dInterlineado) * (i + 1), so with
    ''' size 12 and spacing 3 the rows fall at 4, 8 and 12 mm. Nothing is drawn while
    ''' m_oContenidoImprimible is Nothing.
    ''' </summary>
    Friend Sub panelFuentes_Paint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try

            Dim iInterlineado As Double
            Dim rectImprimible As Rectangle
            Dim oFontNombre As Font
            Dim iAjustePosX As Integer

            If Not m_ofrm.m_oContenidoImprimible Is Nothing Then
                iInterlineado = m_ofrm.m_oContenidoImprimible.dInterlineado

                ' With the millimetre page unit, the rectangle, the text coordinates and the
                ' measured widths below are all in millimetres.
                e.Graphics.PageUnit = GraphicsUnit.Millimeter
                ' Obtenemos las dimensiones de un rectángulo que repesenta el tamaño de la hoja dedestino de impresión.
                rectImprimible = New Rectangle(2, 2, m_ofrm.NUpDownTamanhoH.Value + 2, m_ofrm.NUpDownTamanhoV.Value + 2)
                e.Graphics.FillRectangle(Brushes.AliceBlue, rectImprimible)
                ' Creamos una fuente para escribir los nombres de las entidades que van a ser impresas.
                Dim strNombreTabla As String = m_ofrm.m_oContenidoImprimible.dSetContenido.Tables(0).TableName
                ' Empty combos get their first entry so that the Font constructor below receives a
                ' font name; with no items they stay empty.
                If m_ofrm.comboTipoLetra.Text = "" Then
                    If m_ofrm.comboTipoLetra.Items.Count > 0 Then
                        m_ofrm.comboTipoLetra.SelectedIndex = 0
                    End If
                End If
                If m_ofrm.comboTipoPapel.Text = "" Then
                    If m_ofrm.comboTipoPapel.Items.Count > 0 Then
                        m_ofrm.comboTipoPapel.SelectedIndex = 0
                    End If
                End If
                ' The size is given in points although the page unit is millimetres; GDI+ converts
                ' between the two when drawing.
                oFontNombre = New Font(m_ofrm.comboTipoLetra.Text, m_ofrm.NupDownTamLetra.Value, FontStyle.Regular, GraphicsUnit.Point)
                For i As Integer = 0 To m_ofrm.m_oContenidoImprimible.dSetContenido.Tables(0).Rows.Count - 1 Step 1
                    ' Dibujamos el título de la entidad que vamos a imprimir en el rectángulo que representa la hoja.
                    e.Graphics.PageUnit = GraphicsUnit.Millimeter
                    e.Graphics.DrawString(m_ofrm.m_oContenidoImprimible.DameTituloEntidadLinea(strNombreTabla, i), oFontNombre, Brushes.Black, 10, (CDbl(m_ofrm.NupDownTamLetra.Value) / iInterlineado) * (i + 1))

                    ' Obtenemos la máxima longitud que tiene el nombre de las entidades de este lote
                    ' para poder alinear el contenido
                    iAjustePosX = ObtenMaximaLongitud(e.Graphics, oFontNombre, i)
                    ' Dibujamos el contenido de la entidad que vamos a imprimir en el rectángulo que representa la hoja.
                    e.Graphics.DrawString(m_ofrm.m_oContenidoImprimible.DameContenidoEntidadLinea(strNombreTabla, i), oFontNombre, Brushes.Black, 10 + iAjustePosX, (CDbl(m_ofrm.NupDownTamLetra.Value) / iInterlineado) * (i + 1))
                Next
                oFontNombre.Dispose()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets up the form in its collapsed state, loads the types and the saved configurations,
    ''' selects defaults and sizes the page panel. Order matters: the type tables must exist before
    ''' the combos are bound and before paper sizing, and the configuration table must exist before
    ''' comboConfiguraciones is bound or its row count is checked.
    ''' </summary>
    Friend Sub FormConfiguracionPegatinas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' DEFINIMOS LA VISUALIZACION INICIAL DEL FORM, OCULTANDO LAS DIFERENTES AGRUPACIONES DE PARAMETROS 
            ' PUDIENDOSE DESPLEGAR Y OCULTAR DEPENDIENDO DE LAS NECESIDADES DEL USUARIO

            ' INHABILITAMOS LA OPCION DE BORRADO DE CONFIGURACIONES DE IMPRESIÓN HASTA QUE NO SE CARGUE UNA CONFIGURACION
            m_ofrm.m_WXPcontextMenu.Item(0).Item(0).Enabled = False
            m_ofrm.m_WXPcontextMenu.Item(0).Item(1).Enabled = False


            ' The advanced groups and the save button start hidden; OpcionesAvanzadas_Click shows
            ' them.
            m_ofrm.groupColocacion.Visible = False
            m_ofrm.groupFuentes.Visible = False
            m_ofrm.groupVisualizacion.Visible = False
            m_ofrm.btGuardarConfiguracion.Visible = False

            ' Establecemos la orientación por defecto de la impresión vertical
            m_bOrientacion = True


            ' PONEMOS CERO EN TODOS LOS PARAMENTROS RELACIONADOS CON LA VISUALIZACION DE LAS ETIQUETAS
            If m_ofrm.iTipoImprimible = FormConfiguracionImpresion.TiposImprimibles.Informes Then
                ' LOS INFORMES SE IMPRIMEN A DOBLE CARA Y POR LO TANTO DEBEN SER VISUALIZADOS DE UNO EN UNO
                ' PUES LA COLOCACION EN EL PAPEL FISICO ES DIFERENTE SEGUN SE IMPRIMA UNA CARA U OTRA
                m_ofrm.NUpDownXPegPorPag.Visible = False
                m_ofrm.labelNumPorPag.Visible = False
                m_ofrm.NUpDownYPegPorPag.Visible = False
                ' Reports are laid out one per page, so the per-page counts are forced to 1 and
                ' hidden, and the displacements step by 20 instead of the 1 that LimpiarForm sets.
                m_ofrm.NUpDownXPegPorPag.Value = 1
                m_ofrm.NUpDownYPegPorPag.Value = 1

                m_ofrm.NUpDownDesplazamientoH.Increment = 20
                m_ofrm.NUpDownDesplazamientoV.Increment = 20

                ' Reports default to horizontal orientation, the opposite of the vertical default
                ' set just above.
                m_bOrientacion = False
                m_ofrm.radioOrientacionH.Checked = True
                m_ofrm.radioOrientacionV.Checked = False

                ' On a first load dSetTipos is still Nothing at this point, so this call returns
                ' at its guard; the paper sizing that takes effect is the call near the end of
                ' this method.
                comboTipoPapel_SelectedIndexChanged()
            End If

            ' Default 50 x 50 label size and 12-point font until a configuration is selected; a
            ' NumericUpDown throws if a value falls outside its Minimum and Maximum.
            m_ofrm.NUpDownTamanhoH.Value = 50
            m_ofrm.NUpDownTamanhoV.Value = 50
            m_ofrm.NupDownTamLetra.Value = 12

            ' CARGAMOS LOS COMBOS DE SELECCION CON LOS DIFERENTES TIPOS TANTO DE LAS FUENTES DE LETRAS 
            ' COMO LOS TAMAÑOS DE LAS ETIQUETAS Y LOS FORMATOS DE IMPRESION (VERTICALMENTE U HORIZONTALEMNTE)


            ' CARGAMOS LOS TIPOS DE FUENTES QUE PUDIERAMOS MOSTRAR
            CargarTablasDeTipos(m_ofrm.iTipoImprimible)

            ' cargamos las configuraciones de impresión de la base de datos
            CargarTablaConfiguraciones(m_ofrm.iTipoImprimible)

            ' Cargamos el combo de configuraciones de impresión
            CargarComboConfiguraciones()

            ' CARGAMOS EL COMBO DE FUENTES
            CargarCombosDeTipos()
            ' Seleccionamos la primera fuente como elemento seleccionado 
            If m_ofrm.comboTipoLetra.Items.Count > 0 Then
                m_ofrm.comboTipoLetra.SelectedIndex = 0
            End If

            ' With no saved configurations the combo is disabled and keeps index -1, so the paper
            ' sizing that follows falls back to paper id 1.
            If dSetConfiguraciones.Tables(0).Rows.Count > 0 Then
                m_ofrm.comboConfiguraciones.SelectedIndex = 0
            Else
                m_ofrm.comboConfiguraciones.Enabled = False
            End If

            ' EJECUTAMOS EL EVENTO QUE USAREMOS PARA PREVISUALIZAR LA CONFIGURACION DE IMPRESION
            comboTipoPapel_SelectedIndexChanged()

            ' The exit button and the rounded panel are hidden in the collapsed layout;
            ' OpcionesAvanzadas_Click shows the panel again.
            m_ofrm.btSalir.Visible = False
            m_ofrm.WinRoundPanel1.Visible = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sizes the page panel for the paper of the selected configuration and redraws the label grid.
    ''' The paper id is taken from the configuration row at comboConfiguraciones.SelectedIndex, or
    ''' is 1 when no configuration is selected; the paper combo's own selection is not read here. If
    ''' no paper row has that id, nothing changes and no grid is drawn.
    ''' </summary>
    Friend Sub comboTipoPapel_SelectedIndexChanged()
        Try
            If Not dSetTipos Is Nothing Then
                Dim rowsPapel As DataRow() = Nothing
                Dim iIdPap As Integer

                ' OBTENEMOS EL TAMAÑO DEL FOMATO DE PAPEL QUE SE HA SELECCIONADO
                ' Y CONFIGURAMOS CON ESE TAMAÑO EL PANEL DE COLOCACIONES PARA 
                'QUE EL USUARIO VEA REFLEJADOS EN EL PANEL DE COLOCACIONES EL
                ' TAMAÑO Y FORMATO DE PAPEL QUE VA A UTILIZAR PARA LA IMPRESION

                If Not m_ofrm.comboConfiguraciones.SelectedIndex = -1 Then
                    ' Looking the row up by combo index relies on comboConfiguraciones being bound
                    ' to this same table, in the same row order.
                    iIdPap = CInt(dSetConfiguraciones.Tables(0).Rows(m_ofrm.comboConfiguraciones.SelectedIndex).Item(CAMPO_ID_PAPEL))
                Else
                    iIdPap = 1
                End If
                ' Select filters the cached paper table in memory; the id is an Integer, so the
                ' filter is a plain numeric comparison such as Id_Tipo_Papel= 3.
                rowsPapel = dSetTipos.Tables(TABLA_PAPEL).Select(" Id_Tipo_Papel= " & iIdPap)
                ' GetLength(0) is the number of matching paper rows; only the first match is used.
                If rowsPapel.GetLength(0) > 0 Then

                    ' Rescatamos las medidas de la hoja definida
                    m_iTamañoPapelH = Math.Round(rowsPapel(0).Item("Tamaño_Horizontal") * dfactorConversion)
                    m_iTamañoPapelV = Math.Round(rowsPapel(0).Item("Tamaño_Vertical") * dfactorConversion)

                    m_ofrm.panelColocaciones.Size = New Size(CInt(rowsPapel(0).Item("Tamaño_Horizontal")), CInt(rowsPapel(0).Item("Tamaño_Vertical")))

                    ' Verificamos la orientación de colacacion
                    If m_bOrientacion Then
                        m_ofrm.panelColocaciones.Size = New Size(Math.Round(m_iTamañoPapelH / dfactorConversion), Math.Round(m_iTamañoPapelV / dfactorConversion))
                    Else
                        m_ofrm.panelColocaciones.Size = New Size(Math.Round(m_iTamañoPapelV / dfactorConversion), Math.Round(m_iTamañoPapelH / dfactorConversion))
                    End If
                    ' The grid is rebuilt because the panel may now have a different size.
                    butonPrevisualizar_Click()
                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the preview grid: empties the page panel, then adds one clickable label per
    ''' position, with NUpDownYPegPorPag rows and NUpDownXPegPorPag columns, each sized like a
    ''' label. Layout is suspended while the labels are added and resumed at the end.
    ''' </summary>
    Friend Sub butonPrevisualizar_Click()
        Try
            Dim oLabel As Label
            Dim iPosXPegatina, iPosYPegatina As Integer

            m_ofrm.panelColocaciones.SuspendLayout()

            ' VACIAMOS EL PANEL DE PEGATINAS 
            For iIndice As Integer = m_ofrm.panelColocaciones.Controls.Count - 1 To 0 Step -1
                m_ofrm.panelColocaciones.Controls(iIndice).Dispose()
            Next
            m_ofrm.panelColocaciones.Controls.Clear()

            ' Rows are the outer loop, so labels enter Controls row by row and left to right;
            ' Pegatina_Click and PosicionInicial depend on that index order.
            For j As Integer = 1 To CInt(m_ofrm.NUpDownYPegPorPag.Value) Step 1

                For i As Integer = 1 To CInt(m_ofrm.NUpDownXPegPorPag.Value) Step 1
                    oLabel = New Label()
                    oLabel.BackColor = Color.AliceBlue
                    ' Each label is preceded by one displacement gap per column plus the widths of
                    ' the labels before it: with displacement 5 and width 50, columns start at 5,
                    ' 60 and 115. Rows follow the same rule vertically.
                    iPosXPegatina = ((i * m_ofrm.NUpDownDesplazamientoH.Value) + (i - 1) * (m_ofrm.NUpDownTamanhoH.Value))
                    iPosYPegatina = ((j * m_ofrm.NUpDownDesplazamientoV.Value) + (j - 1) * (m_ofrm.NUpDownTamanhoV.Value))

                    oLabel.Location = New Point(iPosXPegatina, iPosYPegatina)
                    oLabel.Size = New Size(m_ofrm.NUpDownTamanhoH.Value, m_ofrm.NUpDownTamanhoV.Value)
                    oLabel.Name = "pegatina" & i & j

                    ' Clicking a label marks the start position and the run of labels to print, as
                    ' done in Pegatina_Click.
                    AddHandler oLabel.Click, AddressOf Pegatina_Click

                    m_ofrm.panelColocaciones.Controls.Add(oLabel)
                    m_ofrm.panelColocaciones.Refresh()
                Next
            Next

            m_ofrm.panelColocaciones.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Builds an Imprimible from the current form values, makes it the form's document and shows it
    ''' in the preview form. Duplex is switched on when the content has more than one table. The
    ''' same construction is repeated in AsignarPrintDocument and btImprimir_Click, so a change to
    ''' how the document is built has to be made in all three.
    ''' </summary>
    Friend Sub btImpresionPrevia_Click()
        Try
            Dim fpprvLeerEtiquetas As FormPrintPreviewEvlaRex
            Dim bImpresionDuplex As Boolean

            If m_ofrm.m_oContenidoImprimible.NumeroTablas > 1 Then
                bImpresionDuplex = True
            Else
                bImpresionDuplex = False
            End If

            With m_ofrm
                ' Argument order matters: displacements, label size, total labels, start position,
                ' labels per row and per column, the duplex flag, top and left margins, font size,
                ' font name and the content object.
                m_oImprimible = New Imprimible(.NUpDownDesplazamientoH.Value, .NUpDownDesplazamientoV.Value, .NUpDownTamanhoH.Value, .NUpDownTamanhoV.Value, .NUpDownNumeroTotalPegatinas.Value, PosicionInicial, .NUpDownXPegPorPag.Value, .NUpDownYPegPorPag.Value, bImpresionDuplex, .NumUpDownMargenSupeior.Value, .NumUpDownMargenIzquierdo.Value, .NupDownTamLetra.Value, .comboTipoLetra.Text, m_ofrm.m_oContenidoImprimible)
                m_oImprimible.Imagen = m_ofrm.m_oContenidoImprimible.Imagen

                ' establecemos las dimensiones de la hoja de papel que vamos a emplear 
                ' dichas dimensiones vienen definidas por el formato de papel que se haya 
                ' seleccionado en la colección de tipos

                Dim pz As New Printing.PaperSize("custom size", m_iTamañoPapelH, m_iTamañoPapelV)
                m_oImprimible.DefaultPageSettings.PaperSize = pz

                ' Establecemos los valores mínimos para los márgenes de la hoja
                m_oImprimible.DefaultPageSettings.Margins.Bottom = 0
                m_oImprimible.DefaultPageSettings.Margins.Top = 0
                m_oImprimible.DefaultPageSettings.Margins.Left = 0
                m_oImprimible.DefaultPageSettings.Margins.Right = 0

                ' Establecemos la orientación de la hoja de impresión.
                If m_bOrientacion Then
                    m_oImprimible.DefaultPageSettings.Landscape = False
                Else
                    m_oImprimible.DefaultPageSettings.Landscape = True
                End If

                ' Creamos un documento que almacenará la configuración de impresión vigente en el 
                ' formulario de configuración.
                If m_ofrm.m_oDocumento Is Nothing Then
                    m_ofrm.m_oDocumento = New Drawing.Printing.PrintDocument()
                End If
                ' forzamos al documento a imprimir la seleccionada
                m_ofrm.m_oDocumento = m_oImprimible

                fpprvLeerEtiquetas = New FormPrintPreviewEvlaRex(m_oImprimible.PrinterSettings, True, True, False, False)
                fpprvLeerEtiquetas.Document = m_oImprimible
                m_ofrm.OnFormShow(fpprvLeerEtiquetas, False)
                m_oImprimible.PrinterSettings = fpprvLeerEtiquetas.OldPrinterSettings

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ' Asignamos las caracteristicas del form configuracion al PrintDocument de salida 
    Private Sub AsignarPrintDocument()
        Try
            ' Called by btSalir_Click so that m_ofrm.m_oDocumento holds an Imprimible built from
            ' the final on-screen values; unlike the preview and print handlers it shows no
            ' dialog.
            Dim bImpresionDuplex As Boolean

            If m_ofrm.m_oContenidoImprimible.NumeroTablas > 1 Then
                bImpresionDuplex = True
            Else
                bImpresionDuplex = False
            End If
            With m_ofrm
                m_oImprimible = New Imprimible(.NUpDownDesplazamientoH.Value, .NUpDownDesplazamientoV.Value, .NUpDownTamanhoH.Value, .NUpDownTamanhoV.Value, .NUpDownNumeroTotalPegatinas.Value, PosicionInicial, .NUpDownXPegPorPag.Value, .NUpDownYPegPorPag.Value, bImpresionDuplex, .NumUpDownMargenSupeior.Value, .NumUpDownMargenIzquierdo.Value, .NupDownTamLetra.Value, .comboTipoLetra.Text, m_ofrm.m_oContenidoImprimible)
                m_oImprimible.Imagen = m_ofrm.m_oContenidoImprimible.Imagen

                ' establecemos las dimensiones de la hoja de papel que vamos a emplear 
                ' dichas dimensiones vienen definidas por el formato de papel que se haya 
                ' seleccionado en la colección de tipos

                Dim pz As New Printing.PaperSize("custom size", m_iTamañoPapelH, m_iTamañoPapelV)
                m_oImprimible.DefaultPageSettings.PaperSize = pz

                ' Establecemos los valores mínimos para los márgenes de la hoja
                m_oImprimible.DefaultPageSettings.Margins.Bottom = 0
                m_oImprimible.DefaultPageSettings.Margins.Top = 0
                m_oImprimible.DefaultPageSettings.Margins.Left = 0
                m_oImprimible.DefaultPageSettings.Margins.Right = 0

                ' Establecemos la orientación de la hoja de impresión.
                If m_bOrientacion Then
                    m_oImprimible.DefaultPageSettings.Landscape = False
                Else
                    m_oImprimible.DefaultPageSettings.Landscape = True
                End If

                ' Creamos un documento que almacenará la configuración de impresión vigente en el 
                ' formulario de configuración.
                If m_ofrm.m_oDocumento Is Nothing Then
                    m_ofrm.m_oDocumento = New Drawing.Printing.PrintDocument()
                End If

                ' Almacenamos la información de la impresora (documento de impresión)
                m_ofrm.m_oDocumento = m_oImprimible
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds the document as btImpresionPrevia_Click does, lets the user pick a printer when there
    ''' are several, then shows a PageSetupDialog that allows printer and paper but not orientation
    ''' or margins, so those two stay as set from the form. Printing happens only if that dialog is
    ''' not cancelled.
    ''' </summary>
    Friend Sub btImprimir_Click()
        Dim f As FormComboSeleccion
        ' Declared outside the Try so that the Finally block can dispose it whatever path is
        ' taken.
        Dim printDialogConfig As New PageSetupDialog
        Try
            Dim iCont As Integer
            Dim dsetImpresoras As DataSet
            Dim bImpresionDuplex As Boolean


            If m_ofrm.m_oContenidoImprimible.NumeroTablas > 1 Then
                bImpresionDuplex = True
            Else
                bImpresionDuplex = False
            End If

            With m_ofrm
                m_oImprimible = New Imprimible(.NUpDownDesplazamientoH.Value, .NUpDownDesplazamientoV.Value, .NUpDownTamanhoH.Value, .NUpDownTamanhoV.Value, .NUpDownNumeroTotalPegatinas.Value, PosicionInicial, .NUpDownXPegPorPag.Value, .NUpDownYPegPorPag.Value, bImpresionDuplex, .NumUpDownMargenSupeior.Value, .NumUpDownMargenIzquierdo.Value, .NupDownTamLetra.Value, .comboTipoLetra.Text, m_ofrm.m_oContenidoImprimible)
                m_oImprimible.Imagen = m_ofrm.m_oContenidoImprimible.Imagen

                ' establecemos las dimensiones de la hoja de papel que vamos a emplear 
                ' dichas dimensiones vienen definidas por el formato de papel que se haya 
                ' seleccionado en la colección de tipos

                Dim pz As New Printing.PaperSize("custom size", m_iTamañoPapelH, m_iTamañoPapelV)
                m_oImprimible.DefaultPageSettings.PaperSize = pz

                ' Establecemos los valores mínimos para los márgenes de la hoja
                m_oImprimible.DefaultPageSettings.Margins.Bottom = 0
                m_oImprimible.DefaultPageSettings.Margins.Top = 0
                m_oImprimible.DefaultPageSettings.Margins.Left = 0
                m_oImprimible.DefaultPageSettings.Margins.Right = 0

                ' Establecemos la orientación de la hoja de impresión.
                If m_bOrientacion Then
                    m_oImprimible.DefaultPageSettings.Landscape = False
                Else
                    m_oImprimible.DefaultPageSettings.Landscape = True
                End If

                ' Creamos un documento que almacenará la configuración de impresión vigente en el 
                ' formulario de configuración.
                If m_ofrm.m_oDocumento Is Nothing Then
                    m_ofrm.m_oDocumento = New Drawing.Printing.PrintDocument()
                End If

                ' Almacenamos la información de la impresora (documento de impresión)
                m_ofrm.m_oDocumento = m_oImprimible

                printDialogConfig.PrinterSettings = m_oImprimible.PrinterSettings
                printDialogConfig.PageSettings = m_oImprimible.DefaultPageSettings

                printDialogConfig.PrinterSettings = m_ofrm.m_oDocumento.PrinterSettings
                printDialogConfig.AllowPrinter = True
                printDialogConfig.AllowPaper = True
                printDialogConfig.AllowOrientation = False
                printDialogConfig.AllowMargins = False

                ' Comprobamos que existe más de una impresora instalada
                If Environment.OSVersion.Version.Major >= "6" AndAlso System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 1 Then

                    ' Creamos un DataSet para almacenar la lista de impresoras instaladas.
                    dsetImpresoras = New DataSet()
                    ' FormComboSeleccion receives a table of Id_Valor, the printer's position in
                    ' InstalledPrinters, and Valor, the printer's name.
                    dsetImpresoras.Tables.Add(New DataTable("Impresoras"))
                    dsetImpresoras.Tables("Impresoras").Columns.Add("Id_Valor")
                    dsetImpresoras.Tables("Impresoras").Columns.Add("Valor")

                    ' Almacenamos la lista de impresoras instaladas
                    For iCont = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1 Step 1
                        dsetImpresoras.Tables("Impresoras").Rows.Add(iCont, System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(iCont))
                    Next

                    ' Creamos un nuevo formulario que nos permitirá seleccionar la impresora
                    ' deseada
                    f = New FormComboSeleccion(dsetImpresoras)
                    f.TituloForm = "Selección Impresora"
                    f.TituloLabel = "Impresora"
                    ' The current printer name is passed in as the preselected text; on OK the
                    ' returned text becomes the dialog's PrinterName.
                    f.sTextoSeleccionado = printDialogConfig.PrinterSettings.PrinterName
                    If f.ShowDialog() = DialogResult.OK Then
                        'Se configura el elemento seleccionado como la impresora por defecto del PrinterSetting
                        printDialogConfig.PrinterSettings.PrinterName = f.sTextoSeleccionado
                        m_ofrm.Refresh()
                        f.Close()
                    End If
                    f.Dispose()
                End If

                ' Mostramos el diálogo de impresión.
                If printDialogConfig.ShowDialog() <> DialogResult.Cancel Then
                    m_ofrm.m_oDocumento.PrinterSettings = printDialogConfig.PrinterSettings
                    m_ofrm.m_oDocumento.DefaultPageSettings.PaperSize = m_oImprimible.DefaultPageSettings.PaperSize
                    m_ofrm.m_oDocumento.Print()
                End If

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' f is disposed inside the chooser branch; here only the reference is dropped and the
            ' page setup dialog is disposed.
            f = Nothing
            printDialogConfig.Dispose()
        End Try
    End Sub

    Friend Sub btSalir_Click()
        Try
            ' The document is stored before the form is closed and disposed, because it is built
            ' from the form's controls.
            AsignarPrintDocument()

            m_ofrm.Close()
            m_ofrm.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves the current values as a configuration: checks the required fields, asks for a name
    ''' when inserting, inserts or updates through Impresion, then reloads the list and reselects
    ''' the saved id.
    ''' </summary>
    Friend Sub btGuardarConfiguracion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sNombreCfg As String
        Dim iTipoImpresion As Integer
        Dim oInputBox As FormInputBox
        Dim oImpresion As Impresion
        Try

            If ComprobarCamposObligatorios() Then

                ' AVISAMOS AL USUARIO DE QUE VA A MODIFICAR UNA CONFIGURACION DE IMPRESION 
                ' EXISTENTE
                ' VERIFICAMOS COMO USUARIO SI TIENE PERMISOS PARA HACER ESE UPDATE
                ' SI ES ASI, ACTUALIZAMOS EL REGISTRO EXISTENTE
                ' SINO, LO INSERTAMOS PARA EL USUARIO QUE TENGA CONECTADO EN ESE MOMENTO
                If m_iIdConfiguracion = -1 Then
                    oInputBox = New FormInputBox
                    oInputBox.ResourceKeyForQuestion = "TextEscribaNombreConfiguracion"
                    oInputBox.StartPosition = FormStartPosition.CenterParent
                    oInputBox.ApplyStyle(Constantes.oEstilo)
                    oInputBox.ChangeLanguage(ResourcesPool.Manager)
                    ' If the dialog is not confirmed, sNombreCfg stays Nothing, which VB string
                    ' comparison treats as equal to "", so the save below is skipped.
                    If oInputBox.ShowDialog() = DialogResult.OK Then
                        sNombreCfg = oInputBox.Respuesta
                    End If
                Else
                    sNombreCfg = m_ofrm.comboConfiguraciones.Text
                End If

                ' REALIZAMOS EL UPDATE 
                If sNombreCfg <> "" Then

                    ' Rescatamos la orientación de impresión
                    If m_bOrientacion Then
                        ' These ids mirror comboConfiguraciones_SelectedIndexChanged: 2 is
                        ' vertical and 1 is horizontal.
                        iTipoImpresion = 2
                    Else
                        iTipoImpresion = 1
                    End If

                    oImpresion = New Impresion()

                    If m_iIdConfiguracion = -1 Then
                        ' The id returned by the insert is kept, so a second save in the same
                        ' session updates this row instead of inserting another. The literal "re"
                        ' is sent as the font style for both insert and update.
                        m_iIdConfiguracion = oImpresion.InsertaConfiguracionImpresion(m_ofrm.iTipoImprimible, m_ofrm.m_iIdDelegacion, _
                        m_ofrm.m_iIdUsuarioConectado, sNombreCfg, m_ofrm.NUpDownDesplazamientoH.Value, m_ofrm.NUpDownDesplazamientoV.Value, m_ofrm.NUpDownTamanhoH.Value, m_ofrm.NUpDownTamanhoV.Value, _
                        m_ofrm.NUpDownXPegPorPag.Value, m_ofrm.NUpDownYPegPorPag.Value, PosicionInicial, m_ofrm.comboTipoLetra.SelectedValue, m_ofrm.NupDownTamLetra.Value, "re", m_ofrm.comboTipoPapel.SelectedValue, iTipoImpresion, m_ofrm.NumUpDownMargenSupeior.Value, m_ofrm.NumUpDownMargenIzquierdo.Value, EstadoDeUsuario.UsuarioConectado)
                    Else
                        oImpresion.ActualizaConfiguracionImpresion(m_iIdConfiguracion, m_ofrm.iTipoImprimible, m_ofrm.m_iIdDelegacion, _
                        m_ofrm.m_iIdUsuarioConectado, sNombreCfg, m_ofrm.NUpDownDesplazamientoH.Value, m_ofrm.NUpDownDesplazamientoV.Value, m_ofrm.NUpDownTamanhoH.Value, m_ofrm.NUpDownTamanhoV.Value, _
                        m_ofrm.NUpDownXPegPorPag.Value, m_ofrm.NUpDownYPegPorPag.Value, PosicionInicial, m_ofrm.comboTipoLetra.SelectedValue, m_ofrm.NupDownTamLetra.Value, "re", m_ofrm.comboTipoPapel.SelectedValue, iTipoImpresion, m_ofrm.NumUpDownMargenSupeior.Value, m_ofrm.NumUpDownMargenIzquierdo.Value, EstadoDeUsuario.UsuarioConectado)
                    End If

                    ' The combo may have been disabled at load when there were no configurations;
                    ' after a save the list has at least one entry.
                    m_ofrm.comboConfiguraciones.Enabled = True

                    ' Actualizamos la lista de configuraciones de impresion
                    CargarTablaConfiguraciones(m_ofrm.iTipoImprimible)
                    CargarComboConfiguraciones()
                    ' Rebinding replaces the data source, so the saved row is reselected by its id
                    ' value rather than by its index.
                    m_ofrm.comboConfiguraciones.SelectedValue = m_iIdConfiguracion
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The input box exists only when a new name was asked for, hence the Nothing check.
            If Not oInputBox Is Nothing Then
                oInputBox.Dispose()
            End If
            If Not oImpresion Is Nothing Then
                oImpresion = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the advanced groups and the save button, places the second context-menu item 20 pixels
    ''' below the first, and enlarges and moves the form so that the extra groups fit.
    ''' </summary>
    Friend Sub OpcionesAvanzadas_Click()
        Try
            m_ofrm.groupColocacion.Visible = True
            m_ofrm.groupFuentes.Visible = True
            m_ofrm.groupVisualizacion.Visible = True
            m_ofrm.btGuardarConfiguracion.Visible = True

            m_ofrm.m_WXPcontextMenu.Item(1).Top = m_ofrm.m_WXPcontextMenu.Item(0).Top + m_ofrm.m_WXPcontextMenu.Item(0).Height + 20
            m_ofrm.m_WXPcontextMenu.Item(1).Left = m_ofrm.m_WXPcontextMenu.Item(0).Left

            m_ofrm.m_WXPcontextMenu.Item(1).Visible = True

            m_ofrm.WinRoundPanel1.Visible = True

            With m_ofrm
                .Size = New Size(TamañoFormExpandidoX, TamañoFormExpandidoY)
            End With

            m_ofrm.Location = New Point(50, 50)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Deletes the loaded configuration after confirmation. The deletion is allowed to a global
    ''' administrator, or when the connected user equals m_sUsuario; any other user gets a
    ''' permission message.
    ''' </summary>
    Friend Sub EliminaConfiguracionImpresion()
        Dim oImpresion As Impresion
        Try
            ' The double negation reduces to the inner conjunction: an id must be loaded (not -1)
            ' and the combo must have a selected value.
            If Not (CBool(m_iIdConfiguracion <> -1) AndAlso CBool(Not (m_ofrm.comboConfiguraciones.SelectedValue = Nothing))) = False Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarConfiguracionImpresion"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' COMPROBAMOS LOS PERMISOS DEL USUARIO QUE HA CREADO LA CONFIGURACION DE IMPRESION
                    ' SI TIENE PERMISOS O SI ES EL USUARIO QUE LO HA CREADO CONTINUAMOS CON LA ELIMINACION
                    ' DE LO CONTRARIO INFORMARIAMOS AL USUARIO DE QUE CREE NO TIENE PERMISOS PARA EFECTURAR
                    ' LA ELIMINACION 
                    If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal) Or EstadoDeUsuario.UsuarioConectado = m_sUsuario Then
                        ' m_sUsuario holds the row's last-modification user, read when the
                        ' configuration was selected.
                        oImpresion = New Impresion()
                        oImpresion.EliminaConfiguracionImpresion(m_iIdConfiguracion)
                        ' actualizamos la lista de configuraciones de impresion
                        CargarTablaConfiguraciones(m_ofrm.iTipoImprimible)
                        CargarComboConfiguraciones()
                        ' Clearing the selection leaves no configuration chosen in the rebound
                        ' combo.
                        m_ofrm.comboConfiguraciones.SelectedValue = Nothing
                    Else
                        ' Informamos al usurio de que no tiene permisos para eliminnar una configuracion 
                        ' de impresion de la que él no ha sido el creador
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oImpresion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new configuration: the id of -1 makes the next save insert, and LimpiarForm
    ''' restores the defaults.
    ''' </summary>
    Friend Sub NuevaConfiguracionImpresion()
        Try
            m_iIdConfiguracion = -1
            LimpiarForm()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected configuration row into the controls, enables the context-menu items and
    ''' redraws the grid; with no selected value it clears the form instead. The id and the user are
    ''' reset first, so they never keep values from a previous selection.
    ''' </summary>
    Friend Sub comboConfiguraciones_SelectedIndexChanged()
        Try

            Dim iIndex As Integer

            m_iIdConfiguracion = -1
            m_sUsuario = ""

            If Not m_ofrm.comboConfiguraciones.SelectedValue Is Nothing Then
                iIndex = m_ofrm.comboConfiguraciones.SelectedIndex

                ' SelectedValue is the Id_Configuracion column (the combo's ValueMember), while
                ' the row itself is fetched from the bound table by SelectedIndex.
                m_iIdConfiguracion = CInt(m_ofrm.comboConfiguraciones.SelectedValue)

                m_sUsuario = dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Ultima_Modificacion_Usuario)

                ' CARGAMOS LA CONFIGURACION DE IMPRESION 
                m_ofrm.NUpDownDesplazamientoH.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Desplazamiento_H))
                m_ofrm.NUpDownDesplazamientoV.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Desplazamiento_V))
                ' The total number of labels comes from the content's table count, not from the
                ' saved row.
                m_ofrm.NUpDownNumeroTotalPegatinas.Value = m_ofrm.m_oContenidoImprimible.NumeroTablas
                m_ofrm.NUpDownTamanhoH.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Dimension_H))
                m_ofrm.NUpDownTamanhoV.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Dimension_V))

                m_ofrm.NupDownTamLetra.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Tamaño_Fuente))

                m_ofrm.NumUpDownMargenSupeior.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Margen_Superior))
                m_ofrm.NumUpDownMargenIzquierdo.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Margen_Izquierdo))

                If m_ofrm.iTipoImprimible = FormConfiguracionImpresion.TiposImprimibles.Informes Then
                    m_ofrm.NUpDownXPegPorPag.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Numero_Elementos_H))
                    m_ofrm.NUpDownXPegPorPag.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Numero_Elementos_V))
                    m_ofrm.NUpDownNumeroTotalPegatinas.Value = m_ofrm.m_oContenidoImprimible.NumeroTablas

                End If

                ' The font and paper combos are selected by id, matching column 0 of the type
                ' tables they are bound to.
                m_ofrm.comboTipoLetra.SelectedValue = dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Id_Fuente)
                m_ofrm.comboTipoPapel.SelectedValue = dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Id_Tipo_Papel)

                ' The per-page counts are applied here for every printable type, after the
                ' report-only block above.
                m_ofrm.NUpDownXPegPorPag.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Numero_Elementos_H))
                m_ofrm.NUpDownYPegPorPag.Value = CDec(dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Numero_Elementos_V))

                ' Only ids 1 and 2 are handled; any other value leaves the radios and
                ' m_bOrientacion as they were.
                Select Case dSetConfiguraciones.Tables(0).Rows(iIndex).Item(ColumnasConfiguracionImpresion.Id_Orientacion)
                    Case 1
                        m_ofrm.radioOrientacionH.Checked = True
                        m_ofrm.radioOrientacionV.Checked = False
                        m_bOrientacion = False
                    Case 2
                        m_ofrm.radioOrientacionH.Checked = False
                        m_ofrm.radioOrientacionV.Checked = True
                        m_bOrientacion = True
                End Select

                ' HABILITAMOS LAS OPCIONES DE GUARDAR Y EDITAR UNA CONFIGURACION DE IMPRESION
                m_ofrm.m_WXPcontextMenu.Item(0).Item(0).Enabled = True
                m_ofrm.m_WXPcontextMenu.Item(0).Item(1).Enabled = True

                ' PREVISUALIZAMOS LA CONFIGURACION
                butonPrevisualizar_Click()
            Else
                LimpiarForm()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ' Privado
    Private Sub LimpiarForm()
        ' Resets the controls to fixed defaults: 1 x 1 labels per page with a displacement step of
        ' 1, a 100 x 100 label, an 8-point font, displacements and margins of 1, one label in
        ' total, the first font and paper, vertical orientation, and enabled context-menu items.
        Try

            ' LIMPIAMOS LAS VARIABLES DEL FORM 
            m_iIdConfiguracion = -1
            ' Clearing the combo value together with the id leaves no configuration counted as
            ' loaded.
            m_ofrm.comboConfiguraciones.SelectedValue = Nothing
            m_sUsuario = ""

            ' LIMPIAMOS EL FORM DE VARIABLES DEL USUARIO
            m_ofrm.NUpDownXPegPorPag.Value = 1
            m_ofrm.NUpDownYPegPorPag.Value = 1
            m_ofrm.NUpDownDesplazamientoH.Increment = 1
            m_ofrm.NUpDownDesplazamientoV.Increment = 1

            m_ofrm.NUpDownTamanhoH.Value = 100
            m_ofrm.NUpDownTamanhoV.Value = 100
            m_ofrm.NupDownTamLetra.Value = 8

            m_ofrm.NUpDownDesplazamientoH.Value = 1
            m_ofrm.NUpDownDesplazamientoV.Value = 1
            m_ofrm.NUpDownNumeroTotalPegatinas.Value = 1

            m_ofrm.NumUpDownMargenSupeior.Value = 1
            m_ofrm.NumUpDownMargenIzquierdo.Value = 1

            If m_ofrm.comboTipoLetra.Items.Count > 0 Then
                m_ofrm.comboTipoLetra.SelectedIndex = 0
            End If
            If m_ofrm.comboTipoPapel.Items.Count > 0 Then
                m_ofrm.comboTipoPapel.SelectedIndex = 0
            End If

            m_ofrm.radioOrientacionH.Checked = False
            m_ofrm.radioOrientacionV.Checked = True

            m_ofrm.m_WXPcontextMenu.Item(0).Item(0).Enabled = True
            m_ofrm.m_WXPcontextMenu.Item(0).Item(1).Enabled = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Highlights the run of labels to print, starting at the clicked one. Controls are visited in
    ''' index order: any label above the clicked one, or to its left in the same row, is reset; from
    ''' the clicked label on, the next NUpDownNumeroTotalPegatinas labels are highlighted and the
    ''' rest are reset. In a 3 x 2 grid, clicking index 1 with a total of 3 highlights indices 1, 2
    ''' and 3 and sets PosicionInicial to 1.
    ''' </summary>
    Private Sub Pegatina_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iNumPegGrid, iNumPegImp As Integer

            For iNumPegGrid = 0 To m_ofrm.panelColocaciones.Controls.Count - 1 Step 1
                ' Vemos si uno de los controles que tiene el panel es anterior al que acabamos de clickear
                If (m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).Location.Y < CType(sender, Label).Location.Y) Or (m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).Location.Y = CType(sender, Label).Location.Y And m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).Location.X < CType(sender, Label).Location.X) Then
                    m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).BackColor = Color.AliceBlue
                ElseIf (iNumPegImp < m_ofrm.NUpDownNumeroTotalPegatinas.Value) Then
                    m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).BackColor = Color.FromArgb(162, 183, 201)
                    iNumPegImp += 1
                    If iNumPegImp = 1 Then
                        PosicionInicial = iNumPegGrid
                    End If
                Else
                    m_ofrm.panelColocaciones.Controls.Item(iNumPegGrid).BackColor = Color.AliceBlue
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces dSetConfiguraciones with a new DataSet whose table is the list Impresion returns
    ''' for this printable type; callers then rebind the combo with CargarComboConfiguraciones.
    ''' </summary>
    Private Sub CargarTablaConfiguraciones(ByVal iTipo As Integer)
        Try


            dSetConfiguraciones = New DataSet

            Dim oImpresion As Impresion = New Impresion()

            oImpresion.GetConfiguracionesImpresion(iTipo)

            dSetConfiguraciones.Tables.Add(oImpresion.GetConfiguracionesImpresion(iTipo))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fills a new dSetTipos with the fonts and orientations in the current language and with the
    ''' paper types from sQuerySelectPapel. The paper table must carry Tamaño_Horizontal and
    ''' Tamaño_Vertical, which paper sizing reads, and every table must be reachable under the
    ''' TABLA_ name used later.
    ''' </summary>
    Friend Sub CargarTablasDeTipos(ByVal iTipoImpresion As Integer)

        Dim oCache As CacheBDCliente

        Try

            dSetTipos = New DataSet()
            oCache = New CacheBDCliente()

            oCache.DameTablaEnIdioma(dSetTipos, TABLA_FUENTES, CAMPO_ID_FUENTE, ResourcesPool.ActualLanguage)
            ' Rescatamos las orientaciones posibles de impresion
            oCache.DameTablaEnIdioma(dSetTipos, TABLA_ORIENTACIONES, CAMPO_ID_ORIENTACION, ResourcesPool.ActualLanguage)
            oCache.DameTablaSelect(dSetTipos, TABLA_PAPEL, sQuerySelectPapel(ResourcesPool.ActualLanguage, iTipoImpresion))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Binds the configurations with display column 4 (Descripcion_Configuracion) and value column
    ''' 0 (Id_Configuracion), the same positions the enum gives them.
    ''' </summary>
    Private Sub CargarComboConfiguraciones()
        Try
            With m_ofrm.comboConfiguraciones
                .DataSource = dSetConfiguraciones.Tables(0)
                .DisplayMember = dSetConfiguraciones.Tables(0).Columns(4).ColumnName
                .ValueMember = dSetConfiguraciones.Tables(0).Columns(0).ColumnName
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Both type tables are bound with column 1 as text and column 0 as id; for paper these are
    ''' Nombre and Id_Tipo_Papel, the first two columns of sQuerySelectPapel.
    ''' </summary>
    Private Sub CargarCombosDeTipos()
        Try
            With m_ofrm.comboTipoLetra
                .DataSource = dSetTipos.Tables(TABLA_FUENTES)
                .DisplayMember = dSetTipos.Tables(TABLA_FUENTES).Columns(1).ColumnName
                .ValueMember = dSetTipos.Tables(TABLA_FUENTES).Columns(0).ColumnName
            End With

            With m_ofrm.comboTipoPapel
                .DataSource = dSetTipos.Tables(TABLA_PAPEL)
                .DisplayMember = dSetTipos.Tables(TABLA_PAPEL).Columns(1).ColumnName
                .ValueMember = dSetTipos.Tables(TABLA_PAPEL).Columns(0).ColumnName
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets the orientation flag from the vertical radio and sizes the page panel from the stored
    ''' scaled paper size: 834 x 1180 gives 210 x 297 vertical and 297 x 210 horizontal. The label
    ''' grid is not rebuilt here.
    ''' </summary>
    Friend Sub radioOrientacion_CheckedChanged()
        Try
            If m_ofrm.radioOrientacionV.Checked Then
                m_bOrientacion = True
                m_ofrm.panelColocaciones.Size = New Size(Math.Round(m_iTamañoPapelH / dfactorConversion), Math.Round(m_iTamañoPapelV / dfactorConversion))
            Else
                m_bOrientacion = False
                m_ofrm.panelColocaciones.Size = New Size(Math.Round(m_iTamañoPapelV / dfactorConversion), Math.Round(m_iTamañoPapelH / dfactorConversion))
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds the paper-type query: id, localized name and both sizes, joined to the language
    ''' table. It keeps only rows of the given configuration type and language whose Fecha_Inicial
    ''' is before now and whose Fecha_Final is null, ordered by name. Values are embedded as
    ''' literals formatted by the DBCache provider's QueryLiteral.
    ''' </summary>
    Private Function sQuerySelectPapel(ByVal iIdiomaActual As Integer, ByVal iTipoImpresion As Integer) As String
        Dim sSql As System.Text.StringBuilder
        Try
            ' 68 is only the initial capacity; the builder grows as the clauses are appended.
            sSql = New System.Text.StringBuilder(68)
            sSql.Append("SELECT TCIP.Id_Tipo_Papel as Id_Tipo_Papel, TCIPI.Nombre as Nombre,TCIP.Tamaño_Horizontal,TCIP.Tamaño_Vertical ")
            sSql.Append(" FROM  Tipos_Configuraciones_Impresion_Papel as TCIP")
            sSql.Append(" INNER JOIN Tipos_Configuraciones_Impresion_Papel_Idiomas as TCIPI ON ")
            sSql.Append(" TCIP.Id_Tipo_Papel = ")
            sSql.Append(" TCIPI.Id_Tipo_Papel ")

            sSql.Append(" WHERE TCIP.Id_Tipo_Configuracion = " & Database.Item(DBPROVIDER_CACHE).QueryLiteral.FromNumber(iTipoImpresion))
            sSql.Append(" AND TCIPI.Id_Idioma = " & Database.Item(DBPROVIDER_CACHE).QueryLiteral.FromNumber(iIdiomaActual))
            sSql.Append(" AND TCIP.Fecha_Inicial < " & Database.Item(DBPROVIDER_CACHE).QueryLiteral.FromDateTime(Now))
            sSql.Append(" AND TCIP.Fecha_Final is Null ORDER BY TCIPI.Nombre")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sSql.ToString
    End Function

    ''' <summary>
    ''' Measures the width of the TituloLinea column of row iIdentificadorLinea in the first content
    ''' table, in the Graphics object's current page unit, and returns it as an Integer; only that
    ''' one row is measured.
    ''' </summary>
    Private Function ObtenMaximaLongitud(ByVal g As System.Drawing.Graphics, ByVal oFont As Font, ByVal iIdentificadorLinea As Integer) As Integer
        Dim iContador As Integer
        Dim iMaxanchoString As Integer

        Try
            iContador = iIdentificadorLinea
            iMaxanchoString = g.MeasureString(m_ofrm.m_oContenidoImprimible.dSetContenido.Tables(0).Rows.Item(iContador)("TituloLinea").ToString, oFont).Width

            Return iMaxanchoString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' Funcion para comprobar los campos obligatorios
    Private Function ComprobarCamposObligatorios() As Boolean
        ' Checks the required controls in a fixed order and stops at the first one whose text is
        ' empty, showing its message and focusing it. The function then ends without a Return and
        ' yields False, so it returns True only when all nine controls are filled.
        Try
            With m_ofrm
                If .NUpDownDesplazamientoH.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoDesplazamientoHObligatorio"))
                    .NUpDownDesplazamientoH.Focus()

                ElseIf .NUpDownDesplazamientoV.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoDesplazamientoVObligatorio"))
                    .NUpDownDesplazamientoV.Focus()

                ElseIf .NUpDownTamanhoH.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoTamañoHObligatorio"))
                    .NUpDownTamanhoH.Focus()

                ElseIf .NUpDownTamanhoV.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoTamañoVObligatorio"))
                    .NUpDownTamanhoV.Focus()

                ElseIf .NUpDownXPegPorPag.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoNumPegHObligatorio"))
                    .NUpDownXPegPorPag.Focus()

                ElseIf .NUpDownYPegPorPag.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoNumPegVObligatorio"))
                    .NUpDownYPegPorPag.Focus()

                ElseIf .comboTipoLetra.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoTipoLetraObligatorio"))
                    .comboTipoLetra.Focus()

                ElseIf .NupDownTamLetra.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoTamañoLetraObligatorio"))
                    .NupDownTamLetra.Focus()

                ElseIf .comboTipoPapel.Text = "" Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoTipoPapelObligatorio"))
                    .comboTipoPapel.Focus()

                Else
                    Return True
                End If
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

End Class
