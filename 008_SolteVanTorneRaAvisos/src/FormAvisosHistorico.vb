''' <summary>
''' Extends the base history form. The constructor builds a FormAvisosHistoricoCode helper bound to
''' this form, and each Load event calls the helper's load to fix and lock the channel combo.
''' </summary>
Public Class FormAvisosHistorico
    Inherits EvlaRex.Avisos.FormAvisosHistorico

    Private m_oMeFormAvisosHistoricoCode As FormAvisosHistoricoCode

    Public Sub New()
        MyBase.New()
        Me.m_oMeFormAvisosHistoricoCode = New FormAvisosHistoricoCode(Me)
        Me.InitializeComponent()
    End Sub

    Private Sub FormAvisosHistorico_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.m_oMeFormAvisosHistoricoCode.load()
    End Sub

End Class
