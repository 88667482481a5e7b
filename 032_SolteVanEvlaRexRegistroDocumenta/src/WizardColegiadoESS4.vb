Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports System.Windows.Forms

''' <summary>
''' <para>ESS - Paso de Control de Comisiones de Servicio.</para>
''' </summary>
Public Class WizardColegiadoESS4
    Inherits WinUserControl
    Implements IWizardable
    Implements IResourceKeys

    ''' <summary>
    ''' Constructor por defecto.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        Me.SetResourceKeys()

    End Sub

    ''' <summary>
    ''' Asignación de claves de recursos multidioma.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

    End Sub

    ''' <summary>
    ''' Mostrar u ocultar controles del panel a través de esta propiedad.
    ''' </summary>
    ''' <param name="bVisible">True para mostrar los contrles del panel, false para ocultarlos.</param>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility

        ' Every failure in this method is caught, logged and shown here, so the caller only ever
        ' receives Nothing and the wizard is never told about the error.
        Try

            If bVisible Then
                ' Activar control de desplazamiento circular.
                RaiseEvent EnablePrevious()
                ' This step has no Next. Finish starts disabled and is turned on only by
                ' ChequeaValores, so coming back to this step checks the text already entered.
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()

                Me.Show()
                ChequeaValores()
            Else

                ' Activar control de desplazamiento circular.
                RaiseEvent EnablePrevious()
                ' Leaving the step turns all three buttons back on, so the step shown next starts
                ' from enabled buttons and disables whatever it needs.
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()

                Me.Hide()
            End If

            Return Nothing

        Catch oExcept As LogSavedException
            ' A LogSavedException has already been written to the remote log, as ComprobarDatos
            ' shows, so only its message is displayed here and it is not logged a second time.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            ' Any other exception is logged first, then a generic message without details is
            ' shown.
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

#Region " Properties "

    ''' <summary>
    ''' Obtener el nombre del paso para mostrarlo en el control.
    ''' </summary>
    Public Function GetName() As String Implements IWizardable.GetName

        Try
            ' If the resource lookup fails, the error is shown and the function returns Nothing as
            ' the step name.
            Return ResourcesPool.GetString("TextAccionPorcentaje")
        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Funcion que obtiene el proximo panel hacia el cual navegar.<br/>
    ''' </summary>
    ''' <param name="hChoices">Tabla hash con las elecciones realizadas por el usuario en todos los pasos hasta el momento</param>
    ''' <returns>Numero del panel hacia el cual se debe realizar la navegacion</returns>
    ''' <remarks>Esta función se ha creado para minimizar la sobreescritura de la propiedad New en los Wizards.</remarks>
    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
            ' This is a fixed value that ignores hChoices, so earlier choices never change where
            ' navigation goes from this step.
            Return 0
        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Proceso de regreso.<br/>
    ''' Propiedad que nos retorna el identificador del panel anterior
    ''' </summary>
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            ' This is a fixed value with no dependence on what the user entered.
            Return 2
        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' Comprobaciones pertinentes de datos necesarios para proceder en control WIZARD
    ''' </summary>
    ''' <remarks>Lanzar siempre excepciones controladas con mensajes a través de WINMSGFORM</remarks>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        Try


            ' This always returns True, so it never blocks the wizard. The percentage is enforced
            ' only through the Finish button.
            Return True
        Catch oExcept As LogSavedException
            Throw oExcept

        Catch oExcept As Exception
            ' Unexpected errors are logged here and rethrown as LogSavedException, so the caller
            ' shows the message without logging it again.
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' <para>Función que obtiene la elección del control actual.</para>
    ''' </summary>
    ''' <param name="hChoices">Tabla hash con las elecciones realizadas por el usuario en todos los pasos hasta el momento</param>
    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
        Try



        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' <para>Función que setea la elección seleccionada en el control al final del WIZARD.</para>
    ''' </summary>
    ''' <param name="hChoices">Tabla hash en la que se añade la elección</param>
    ''' <remarks>
    ''' Se utiliza cuando son muchos datos a transmitir pues en la propiedad
    ''' Get de GetUserChoice habría que escribir muchas líneas
    ''' 
    ''' Se puede llamar cuando se activa el FINISH pero solo con los datos exclusivos
    ''' de ese panel pues no se puede garantizar que los otros hayan sido rellenados.
    ''' </remarks>
    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' Añadir al WIZARD toda la información correspondiente a este control
            ' para compilar el objeto deseado.

            ' Desactivamos el botón de finalizar porque no ha pasado "por el circuito" normal.
            RaiseEvent DisableFinish()

        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' This runs on every key release, including arrows and Tab, and checks the text without
    ''' moving the caret.
    ''' </summary>
    Private Sub textBoxPorcentaje_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textBoxPorcentaje.KeyUp
        Try
            ' Habilitar botones de finalización/siguiente
            ChequeaValores(False)
        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub


#End Region

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            'Llamada a la clase base para cambiar el lenguaje
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub


#Region " Funciones particulares del control "

    Private Sub ChequeaValores(Optional ByVal bPasarFoco As Boolean = False)

        Try
            Dim nAux As Integer
            Dim bOK1 As Boolean

            ' Empty text, non-numeric text or a number outside the Integer range makes the
            ' conversion throw. The inner Catch turns that into a failed check instead of an error
            ' message.
            Try
                bOK1 = True
                ' This is an implicit String to Integer conversion. A decimal entry is rounded
                ' before the range test, so 0.6 becomes 1 and passes.
                nAux = textBoxPorcentaje.Text
            Catch
                bOK1 = False
            End Try
            If bOK1 Then
                ' The range is 1 to 100 inclusive: 0 and negatives fail, 100 passes and 101 fails.
                If nAux > 0 And nAux <= 100 Then
                    bOK1 = True
                Else
                    bOK1 = False
                End If
            Else
                bOK1 = False
            End If

            ' Only Finish is toggled here. Next and Previous keep whatever ChangeVisibility set.
            If Not bOK1 Then
                RaiseEvent DisableFinish()
            Else
                ' Activar control de desplazamiento circular.
                RaiseEvent EnableFinish()

            End If

            If bPasarFoco Then
                Me.textBoxPorcentaje.Focus()
                ' Putting the caret after the last character means the next keystroke adds to the
                ' end of the value.
                Me.textBoxPorcentaje.SelectionStart = Me.textBoxPorcentaje.Text.Length
            End If

        Catch oExcept As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)

        Catch oExcept As Exception
            LogClient.SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region "Declaraciones de evento"

    ''' <summary>
    ''' Evento para que el Wizard deshabilite el boton de finalizar
    ''' </summary>
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish

    ''' <summary>
    ''' Evento para que el Wizard deshabilite el boton de siguiente
    ''' </summary>
    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext

    ''' <summary>
    ''' Evento para que el Wizard deshabilite el boton de anterior
    ''' </summary>
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious

    ''' <summary>
    ''' Evento para que el Wizard habilite el boton de finalizar
    ''' </summary>
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish

    ''' <summary>
    ''' Evento para que el Wizard habilite el boton de siguiente
    ''' </summary>
    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext

    ''' <summary>
    ''' Evento para que el Wizard habilite el boton de anterior
    ''' </summary>
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious

    ''' <summary>
    ''' Evento para hacer que se seleccione un panel determinado
    ''' </summary>
    ''' <param name="panel">Objeto Panel que se hara activo en el Wizard</param>
    Public Event GoToPanel(ByVal iPanel As Integer) Implements Generic.UtilityForms.IWizardable.GoToPanel

    ''' <summary>
    ''' Evento para cerrar el wizard
    ''' </summary>
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard

    ''' <summary>
    ''' Evento para lanzar acciones
    ''' </summary>
    ''' <param name="actionName">Constante con el nombre de la acción</param>
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion

#End Region

End Class
