' Passes language and color changes down to each menu item, casting every direct item to
' WinMenuItem and calling the same method on it. Errors are logged remotely once and turned into
' LogSavedException.
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

Public Class WinContextMenu
	Inherits System.Windows.Forms.ContextMenu
	Implements IMultiLanguage
       Implements IColorChanged

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
		Try
			Dim oEnu As System.Collections.IEnumerator
			oEnu = Me.MenuItems.GetEnumerator

			While oEnu.MoveNext
				' Every item must be a WinMenuItem; any other MenuItem makes CType throw, and that
				' error is logged and replaced.
				Dim oItm As WinMenuItem = CType(oEnu.Current, WinMenuItem)
				oItm.ChangeLanguage(oMultiLanguage)
			End While
		Catch oEx As LogSavedException
			Throw oEx
		Catch ex As Exception
			' The current language is logged with the error to give context.
			LogClient.SaveErrorInRemoteLogFile(ex, CStr(ResourcesPool.ActualLanguage))
			Throw New LogSavedException
		End Try
	End Sub


	Public Sub ChangeColor() Implements IColorChanged.ChangeColor
           Try

               Dim oEnu As System.Collections.IEnumerator
               oEnu = Me.MenuItems.GetEnumerator

               While oEnu.MoveNext
                   ' Only direct items are visited here.
                   Dim oItm As WinMenuItem = CType(oEnu.Current, WinMenuItem)
                   oItm.ChangeColor()
               End While
           Catch oEx As LogSavedException
               Throw oEx
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub
   End Class
