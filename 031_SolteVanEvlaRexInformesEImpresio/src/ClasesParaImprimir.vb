' Prints sticker labels laid out in a grid through the .NET printing pipeline, and holds the
' settings for a requested report. Imprimible is a PrintDocument. It resets its sticker counter in
' OnBeginPrint. Each OnPrintPage call then fills the slots of one page until the page is full or
' every sticker is printed, and asks for another page only in the first case. PintarPegatina draws
' each sticker from one table of the ContenidoImprimible data set, with one title and bold value
' per row, and wraps long values word by word. InformeSolicitado stores a report's id, name,
' archive flag and parameters, plus a wait period and a reports folder read from configuration.
Imports System.Configuration

Imports System.Text
Imports System.Drawing
Imports System.Drawing.Printing

Imports SolteVan.EvlaRex.Seguridad

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports System.Collections.Generic
Imports SolteVan.ComponentesDeServidor
Imports Generic.ServiceComponents

Public Class Imprimible
	Inherits System.Drawing.Printing.PrintDocument
	Private m_dTablePegatina As DataTable

	''' <summary>
	''' These are the gap between neighbouring stickers and, below, the sticker width and height.
	''' All are used as millimetres because drawing sets the page unit to millimetres.
	''' </summary>
	Private m_iDesplazamientoX As Integer
	Private m_iDesplazamientoY As Integer
	Private m_iTamanoX As Integer
	Private m_iTamanoY As Integer
	''' <summary>
	''' These are the total number of stickers to print, the slot where the first page starts, and
	''' how many slots one page holds.
	''' </summary>
	Private m_iNumeroPegatinas As Integer
	Private m_iPosicionInicial As Integer
	Private m_iNumeroPegatinasPorPagina As Integer
	''' <summary>
	''' OnBeginPrint resets NumeroPagina and m_iContador, and both carry over between OnPrintPage
	''' calls, so each page resumes with the next unprinted sticker.
	''' </summary>
	Private NumeroPagina As Integer
	Private m_iContador As Integer
	Private m_oImage As Image
	Private m_oContenido As ContenidoImprimible

	'Si estos dos estan a true indica que las planillas son diferentes y se toma un enfoque u otro para el diseño.
	Private m_bContenidosDistintos As Boolean


	Private m_iTamañoLetra As Integer
	Private m_sTipoLetra As String

	''' <summary>
	''' This is the grid layout. PintarPegatina takes the horizontal slot from position Mod
	''' m_iFilas, and the vertical slot from the quotient by m_iFilas taken Mod m_iColumnas.
	''' </summary>
	Private m_iFilas As Integer
	Private m_iColumnas As Integer
	Private m_iPapelX As Integer
	Private m_iPapelY As Integer
	Private sumaVerticalCoordenadaY As Integer
	Private m_MarxeSuperior As Double
	Private m_MarxeEsquerda As Double
	''' <summary>
	''' The full constructor multiplies margins, offsets and sizes by this factor; with 1 the given
	''' values are used unchanged.
	''' </summary>
	Private Const fConversion As Double = 1

	'Identificador del numero de pixels para separar el titulo del campo
	Const SeparadorTitulosCampos As Integer = 0

	''' <summary>
	''' This is copied from the content before each sticker; the line step is the font size divided
	''' by this value.
	''' </summary>
	Private m_dInterlineado As Single

	Public Sub New(ByVal DespX As Integer, ByVal DespY As Integer, ByVal TamX As Integer, _
				   ByVal TamY As Integer, ByVal NumeroPegatinas As Integer, ByVal Posi As Integer, _
				   ByVal Filas As Integer, ByVal Columnas As Integer, _
				   ByVal bContenidosDistintos As Boolean, ByVal MargenS As Integer, _
				   ByVal MargenI As Integer, ByVal iTamañoLetra As Integer, _
				   ByVal sTipoLetra As String, ByVal Contenido As ContenidoImprimible)
		MyBase.New()
		m_MarxeSuperior = MargenS * fConversion
		m_MarxeEsquerda = MargenI * fConversion

		m_iDesplazamientoX = DespX * fConversion
		m_iDesplazamientoY = DespY * fConversion
		m_iTamanoX = TamX * fConversion
		m_iTamanoY = TamY * fConversion
		m_iNumeroPegatinas = NumeroPegatinas
		' Slots per page come from the grid, so 2 by 3 gives 6. The NumeroPegatinasPorPagina
		' property can later change this count without changing the grid.
		m_iNumeroPegatinasPorPagina = Filas * Columnas
		PosicionInicial = Posi
		m_bContenidosDistintos = bContenidosDistintos
		m_iTamañoLetra = iTamañoLetra
		m_sTipoLetra = sTipoLetra
		m_oContenido = Contenido
		m_iFilas = Filas
		m_iColumnas = Columnas
	End Sub

	Public Sub New(ByVal bContenidosDistintos As Boolean, ByVal iTamañoLetra As Integer, _
				   ByVal sTipoLetra As String, ByVal Contenido As ContenidoImprimible)
		' Only the content, font and per-sticker table flag are set; offsets, sizes, counts and
		' the grid stay at zero.
		MyBase.New()

		m_bContenidosDistintos = bContenidosDistintos
		m_iTamañoLetra = iTamañoLetra
		m_sTipoLetra = sTipoLetra
		m_oContenido = Contenido

	End Sub

	Public Property Contenido() As ContenidoImprimible
		Get
			Contenido = m_oContenido
		End Get
		Set(ByVal value As ContenidoImprimible)
			m_oContenido = value
		End Set
	End Property

	Public Property DesplazamientoX() As Integer
		Get
			DesplazamientoX = m_iDesplazamientoX
		End Get
		Set(ByVal value As Integer)
			m_iDesplazamientoX = value
		End Set
	End Property

	Public Property DesplazamientoY() As Integer
		Get
			DesplazamientoY = m_iDesplazamientoY
		End Get
		Set(ByVal value As Integer)
			m_iDesplazamientoY = value
		End Set
	End Property

	Public Property TamanoX() As Integer
		Get
			TamanoX = m_iTamanoX
		End Get
		Set(ByVal value As Integer)
			m_iTamanoX = value
		End Set
	End Property

	Public Property TamanoY() As Integer
		Get
			TamanoY = m_iTamanoY
		End Get
		Set(ByVal value As Integer)
			m_iTamanoY = value
		End Set
	End Property

	Public Property NumeroPegatinas() As Integer
		Get
			NumeroPegatinas = m_iNumeroPegatinas
		End Get
		Set(ByVal value As Integer)
			m_iNumeroPegatinas = value
		End Set
	End Property

	Public Property NumeroPegatinasPorPagina() As Integer
		Get
			NumeroPegatinasPorPagina = m_iNumeroPegatinasPorPagina
		End Get
		Set(ByVal value As Integer)
			m_iNumeroPegatinasPorPagina = value
		End Set
	End Property

	''' <summary>
	''' Posicion inicial de las pegatinas a imprimir
	''' </summary>
	''' <remarks></remarks>
	Public Property PosicionInicial() As Integer
		Get
			PosicionInicial = m_iPosicionInicial
		End Get
		Set(ByVal value As Integer)
			m_iPosicionInicial = value
		End Set
	End Property

	''' <summary>
	''' Imagen del perfil que se imprimirá
	''' </summary>
	''' <remarks></remarks>
	Public Property Imagen() As Image
		Get
			Imagen = m_oImage
		End Get
		Set(ByVal value As Image)
			m_oImage = value
		End Set
	End Property

	Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
		' The counter and page number are reset here, so printing the same document again starts
		' from the first sticker and from PosicionInicial.
		MyBase.OnBeginPrint(e)
		m_iContador = 0
		NumeroPagina = 0
	End Sub
	Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		'mark whether to stop or continue printing
		Try

			' This becomes True once the last slot of the page is filled while stickers remain; it
			' ends the loop and requests another page.
			Dim bImprimiendoPagina As Boolean = False
			Dim dimagen As Double
			Dim g As Graphics
			Dim Posicion As Integer
			Dim Separador As Integer
			Dim oFont As Font

			dimagen = 15
			g = e.Graphics
			' Millimetres make the layout fields physical lengths, and scale 1 keeps them
			' unscaled.
			g.PageScale = 1 ' Puede ser interesante configurar la escala en el formulario.
			g.PageUnit = GraphicsUnit.Millimeter
			oFont = New Font(m_sTipoLetra, CType(m_iTamañoLetra, Single), FontStyle.Regular, GraphicsUnit.Point)
			' Only the first page starts at the configured slot; later pages fill from slot 0.
			If NumeroPagina = 0 Then
				Posicion = m_iPosicionInicial
			Else
				Posicion = 0
			End If

			While m_iContador <= m_iNumeroPegatinas - 1 And bImprimiendoPagina = False
				If Not bImprimiendoPagina Then
					' With one shared layout every sticker is drawn from table 0. Otherwise
					' sticker n uses table n, so the data set needs one table per sticker.
					If Not m_bContenidosDistintos Then

						Separador = 0 + ObtenMaximaLongitud(g, oFont, 0)
						PintarPegatina(e, Posicion, Separador, 0)
					Else
						Separador = 0 + ObtenMaximaLongitud(g, oFont, m_iContador)
						PintarPegatina(e, Posicion, Separador, m_iContador)
					End If

					' Example with 6 slots, PosicionInicial 4 and 5 stickers: page one fills slots
					' 4 and 5, and at slot 5 stickers remain, so the page ends. Page two fills
					' slots 0 to 2, and the loop stops when the counter reaches 5 without asking
					' for more pages.
					If Posicion < m_iNumeroPegatinasPorPagina - 1 Then
						Posicion = Posicion + 1

					Else
						' When the last sticker lands in the last slot, no empty extra page is
						' opened.
						If m_iContador = m_iNumeroPegatinas - 1 Then
							Posicion = Posicion
						Else

							bImprimiendoPagina = True
							'Si llegamos al final de la página aumentamos el numero de página.
							NumeroPagina = NumeroPagina + 1
						End If
					End If

					'Ir a la siguente pegatina
					m_iContador = m_iContador + 1

				End If
			End While
			oFont.Dispose()
			'Indicamos si hay mas páginas a procesar o no.
			If bImprimiendoPagina Then

				' HasMorePages is set only here, so an exception caught below leaves it at its
				' default and printing stops after the error is shown.
				e.HasMorePages = True

			End If

		Catch ex As LogSavedException
			' PintarPegatina and ObtenMaximaLongitud log before throwing LogSavedException, so
			' here only the message is shown; other errors are logged remotely first.
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)


		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try

	End Sub

	''' <summary>
	''' Draws one sticker at grid slot iPegatinaActual from table iIdentificadorPegatina of the
	''' content. It places the image at the top-left corner, then for each table row a regular-type
	''' title followed by its bold value, positioned by that row's left and top margins.
	''' </summary>
	Private Sub PintarPegatina(ByVal e As PrintPageEventArgs, ByVal iPegatinaActual As Integer, _
	 ByVal Separador As Integer, ByVal iIdentificadorPegatina As Integer)

		Try
			' This is the room in millimetres kept free on the right when deciding whether a value
			' fits on one line.
			Const iMarginDer As Integer = 10
			Dim sparams As New StringBuilder(100)
			Dim y As Integer
			Dim g As Graphics
			Dim eBrush As Brush

			Dim coordY As Single
			Dim coordX As Single
			Dim lenLinea As Integer
			Dim tamLinea As SizeF
			'Utilizaremos este vector para almacenar el contenido de cada columna en caso de que el texto de la columna sea mas largo que el ancho.
			Dim VectorTroceadoSeparadoPorSaltoDeLinea As String()
			Dim i As Integer
			Dim linea As String

			m_dInterlineado = m_oContenido.dInterlineado
			g = e.Graphics
			' The slot origin is the margin, plus the slot index times the size, plus (index + 1)
			' gaps. For example, with Filas 2, Columnas 3, position 3, margins 5, size 60 by 30
			' and gaps 2 and 3, column and row are both 1, giving X = 5 + 60 + 4 = 69 and Y = 5 +
			' 30 + 6 = 41 mm.
			g.PageUnit = GraphicsUnit.Millimeter


			'color negro
			eBrush = Brushes.Black
			'coor X
			coordX = CType(m_MarxeEsquerda + m_iTamanoX * (iPegatinaActual Mod m_iFilas) + m_iDesplazamientoX * ((iPegatinaActual Mod m_iFilas) + 1), Single)
			'coord Y (incluimos calculo de columnas por fila)
			coordY = CType(m_MarxeSuperior + m_iTamanoY * ((Fix(iPegatinaActual / m_iFilas)) Mod m_iColumnas) + m_iDesplazamientoY * ((Fix(iPegatinaActual / m_iFilas)) Mod m_iColumnas + 1), Single)

			Dim oFont As Font = New Font(m_sTipoLetra, CType(m_iTamañoLetra, Single), FontStyle.Regular, GraphicsUnit.Point)
			Dim oFont2 As Font = New Font(m_sTipoLetra, CType(m_iTamañoLetra, Single), FontStyle.Bold, GraphicsUnit.Point)

			'Pinta imagen
			If Not m_oImage Is Nothing Then
				' The image is drawn square with side TamY, so it spans the full sticker height.
				g.DrawImage(m_oImage, coordX, coordY, CType(m_iTamanoY, Single), CType(m_iTamanoY, Single))
			End If


			' There is one pass per row of the sticker's table. A row's vertical place is its top
			' margin times the font size over the interline value, so size 10, interline 4 and top
			' margin 3 give 7.5 mm below the sticker origin.
			For y = 0 To m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).Rows.Count - 1

				g.DrawString(m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), _
								oFont, eBrush, CType(coordX + m_oContenido.DameMargenIzquierdoLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), Single), _
								CType(coordY + ((m_iTamañoLetra / m_dInterlineado) * m_oContenido.DameMargenSuperiorLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y)), Single))

				' The value is trimmed and split on single spaces for wrapping; consecutive spaces
				' yield empty words.
				linea = Trim(m_oContenido.DameContenidoEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y))
				VectorTroceadoSeparadoPorSaltoDeLinea = Split(linea, " ")

				'Cargar en una variable la suma del título y el contenido
				Dim tamTotalEntidadLinea As SizeF = g.MeasureString(linea & m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), oFont)

				'A la hora de medir el ancho (para determinar si cabe en una o más líneas) se tiene en cuenta el margen izquierdo
				If CType(tamTotalEntidadLinea.Width, Integer) < (m_iTamanoX - iMarginDer) Then

					' When the value fits on one line, it starts one millimetre right of its
					' title's measured width, plus the row's left margin.
					Dim tamTituloEntidadLinea As SizeF = g.MeasureString(m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), oFont)

					lenLinea = CType(tamTituloEntidadLinea.Width, Integer)

					'A la hora de escribir en la pegatina el contenido se tiene en cuenta su margen izquierdo
					g.DrawString(linea, oFont2, eBrush, CType(coordX + lenLinea + 1 + m_oContenido.DameMargenIzquierdoLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), Single), CType(coordY + ((m_iTamañoLetra / m_dInterlineado) * m_oContenido.DameMargenSuperiorLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y)), Single))
				Else

					' On the wrapping path, words are buffered in sparams and drawn as a line
					' whenever the fit check fails; the last word always draws whatever remains.
					sumaVerticalCoordenadaY = 0

					For i = 0 To VectorTroceadoSeparadoPorSaltoDeLinea.Length - 1

						'Escribimos un palabra
						sparams.Append(VectorTroceadoSeparadoPorSaltoDeLinea(i))
						'Insertamos un espacio
						sparams.Append(" ")

						If i = VectorTroceadoSeparadoPorSaltoDeLinea.Length - 1 Then

							Dim tamTituloEntidadLinea As SizeF = g.MeasureString(m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), oFont)

							lenLinea = CType(tamTituloEntidadLinea.Width, Integer)

							'A la hora de escribir en la pegatina el contenido se tiene en cuenta su margen izquierdo
							g.DrawString(sparams.ToString(), oFont2, eBrush, CType(coordX + lenLinea + 1 + m_oContenido.DameMargenIzquierdoLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), Single), CType(coordY + ((m_iTamañoLetra / m_dInterlineado) * m_oContenido.DameMargenSuperiorLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y)), Single))
							' Clearing the buffer keeps this row's text out of the next row's
							' value.
							sparams.Remove(0, sparams.Length)

						Else

							Dim tamTituloEntidadLinea As SizeF = g.MeasureString(m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), oFont)

							lenLinea = CType(tamTituloEntidadLinea.Width, Integer)

							tamLinea = g.MeasureString(sparams.ToString() & m_oContenido.DameTituloEntidadLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), oFont)

							' A line is drawn when the title plus the buffered words, including
							' the word just added, is wider than the room left after reserving
							' that word's width again.
							If CType(tamLinea.Width, Integer) > (m_iTamanoX - iMarginDer) - CType(g.MeasureString(VectorTroceadoSeparadoPorSaltoDeLinea(i), oFont).Width, Integer) Then

								'A la hora de escribir en la pegatina el contenido se tiene en cuenta su margen izquierdo
								g.DrawString(sparams.ToString(), oFont2, eBrush, CType(coordX + lenLinea + 1 + m_oContenido.DameMargenIzquierdoLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y), Single), CType(coordY + ((m_iTamañoLetra / m_dInterlineado) * m_oContenido.DameMargenSuperiorLinea(m_oContenido.dSetContenido.Tables(iIdentificadorPegatina).TableName, y)), Single))

								tamLinea = g.MeasureString(sparams.ToString(), oFont)

								'Si la longitud del texto de la linea es distinta de cero...
								If CType(tamLinea.Width, Integer) Then

									' Each wrapped line moves down by the rounded line step, and
									' Math.Round rounds halves to even, so a step of 2.5 becomes
									' 2. coordY is not reset per row, so these extra lines also
									' push every later row of this sticker down.
									sumaVerticalCoordenadaY = sumaVerticalCoordenadaY + CType(Math.Round(m_iTamañoLetra / m_dInterlineado), Integer)

									'Incrementamos el eje Y, es decir, obligamos a escribir un salto de linea.
									coordY = coordY + CType(Math.Round(m_iTamañoLetra / m_dInterlineado), Integer)
								End If
								sparams.Remove(0, sparams.Length)
							End If
						End If
					Next i

				End If

			Next y

			oFont.Dispose()
			oFont2.Dispose()

		Catch ex As LogSavedException
			' Errors already logged pass through; any other error is logged here and replaced by
			' LogSavedException for OnPrintPage to report.
			Throw ex

		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException

		End Try
	End Sub

	''' <summary>
	''' Obtiene la longitud más larga de títulos a pie de campo con el objeto de alienar todos a la 
	''' misma distancia con el prefijo ':'
	''' </summary>
	''' <param name="g"></param>
	''' <param name="oFont"></param>
	''' <returns>Entero con la longitud calculada.</returns>
	''' <remarks></remarks>
	Private Function ObtenMaximaLongitud(ByVal g As Graphics, ByVal oFont As Font, _
											ByVal iIdentificador As Integer) As Integer
		Dim i As Integer
		Dim iLongitud As Integer
		Dim tamTitulo As SizeF
		Dim tablaActual As DataTable
		Try

			' Returns the width of the widest TituloLinea text among the table's rows, measured in
			' the current page unit and rounded to an integer; an empty table gives 0.
			iLongitud = 0
			tablaActual = m_oContenido.dSetContenido.Tables(iIdentificador)
			If Not tablaActual Is Nothing Then
				For i = 0 To tablaActual.Rows.Count - 1
					tamTitulo = g.MeasureString(m_oContenido.dSetContenido.Tables(iIdentificador).Rows(i)("TituloLinea").ToString(), oFont)

					If CType(tamTitulo.Width, Integer) > iLongitud Then
						iLongitud = CType(tamTitulo.Width, Integer)
					End If

				Next
			End If

			Return iLongitud
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

End Class

''' <summary>
''' Holds one requested report: its id, its name, whether to archive it and, with the second
''' constructor, a parameter data set.
''' </summary>
Public Class InformeSolicitado

	Private m_iIdInforme As Integer
	Private m_sNombreInforme As String
	Private m_iTiempo As Integer
	Private m_sCarpetaInformes As String
	Private m_bArchivar As Boolean
	Private m_dSetParametros As DataSet
	''' <summary>
	''' These are app settings keys: the wait period is read as an integer, and the folder is
	''' resolved to an absolute path.
	''' </summary>
	Private Const TIEMPO_SLEEP_INFORMES As String = "PeriodoEsperaGeneracionInforme"
	Private Const CARPETA_INFORMES As String = "CarpetaInformes"


	Public Sub New(ByVal iId_Informe As Integer, ByVal sNombreInforme As String, _
	  ByVal bArchibar As Boolean)

		Try

			m_iIdInforme = iId_Informe
			m_sNombreInforme = sNombreInforme
			m_iTiempo = CType(ConfigurationSettings.AppSettings(TIEMPO_SLEEP_INFORMES), Integer)
			' A backslash is appended so file names can be concatenated directly onto the folder.
			m_sCarpetaInformes = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CARPETA_INFORMES) & "\"
			m_bArchivar = bArchibar

		Catch ex As LogSavedException
			Throw ex

		Catch ex As Exception
			' Configuration errors are logged with the report id and name, then rethrown as
			' LogSavedException so callers know they are already logged.
			LogClient.SaveErrorInRemoteLogFile(ex, iId_Informe.ToString, sNombreInforme)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Matches the first constructor but also keeps the parameter data set, which the first leaves
	''' as Nothing.
	''' </summary>
	Public Sub New(ByVal iId_Informe As Integer, ByVal sNombreInforme As String, _
	  ByVal bArchibar As Boolean, ByVal dSetParametros As DataSet)

		Try

			m_iIdInforme = iId_Informe
			m_sNombreInforme = sNombreInforme
			m_iTiempo = CType(ConfigurationSettings.AppSettings(TIEMPO_SLEEP_INFORMES), Integer)
			m_sCarpetaInformes = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CARPETA_INFORMES) & "\"
			m_dSetParametros = dSetParametros
			m_bArchivar = bArchibar

		Catch ex As LogSavedException
			Throw ex

		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex, iId_Informe.ToString, sNombreInforme)
			Throw New LogSavedException
		End Try
	End Sub

End Class
