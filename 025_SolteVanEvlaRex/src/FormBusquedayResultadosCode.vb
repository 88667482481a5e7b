' Keeps a reference to the FormBusquedayResultados that creates it in its constructor.
Option Strict On
Option Explicit On 

Public Class FormBusquedayResultadosCode

    Private m_frmMe As FormBusquedayResultados

    Public Sub New(ByVal form As FormBusquedayResultados)
        MyBase.New()

        Me.m_frmMe = form

    End Sub

End Class
