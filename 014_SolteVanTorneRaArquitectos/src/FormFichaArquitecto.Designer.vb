Partial Class FormFichaArquitecto

    Private Sub InitializeComponent()
        Me.WinRoundPanel1.SuspendLayout()
        Me.m_WXPcontextMenu.SuspendLayout()
        Me.WXPMenuFormacion.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinMenuRefrescar
        '
        Me.WinMenuRefrescar.Name = "WinMenuRefrescar"
        '
        'WinTextBoxNumColegiado
        '
        Me.WinTextBoxNumColegiado.Name = "WinTextBoxNumColegiado"
        '
        'UcDatosPersona1
        '
        Me.UcDatosPersona1.Name = "UcDatosPersona1"
        '
        'WinMenuColegiadoAnterior
        '
        Me.WinMenuColegiadoAnterior.Name = "WinMenuColegiadoAnterior"
        '
        'WinMenuColegiadoSiguiente
        '
        Me.WinMenuColegiadoSiguiente.Name = "WinMenuColegiadoSiguiente"
        '
        'WinMenuImprimirEtiquetas
        '
        Me.WinMenuImprimirEtiquetas.Name = "WinMenuImprimirEtiquetas"
        '
        'WinMenuEditarProtecciondeDatos
        '
        Me.WinMenuEditarProtecciondeDatos.Name = "WinMenuEditarProtecciondeDatos"
        '
        'WinMenuEditarOtrosDatos
        '
        Me.WinMenuEditarOtrosDatos.Name = "WinMenuEditarOtrosDatos"
        '
        'WinMenuEditarDatosPublicos
        '
        Me.WinMenuEditarDatosPublicos.Name = "WinMenuEditarDatosPublicos"
        '
        'WinMenuNuevaLiquidacion
        '
        Me.WinMenuNuevaLiquidacion.Name = "WinMenuNuevaLiquidacion"
        '
        'WinMenuEditarEstatusPagos
        '
        Me.WinMenuEditarEstatusPagos.Name = "WinMenuEditarEstatusPagos"
        '
        'WinMenuEditarCobrosPagos
        '
        Me.WinMenuEditarCobrosPagos.Name = "WinMenuEditarCobrosPagos"
        '
        'WinMenuEditarCargos
        '
        Me.WinMenuEditarCargos.Name = "WinMenuEditarCargos"
        '
        'WinMenuEditarDescuentosPersonales
        '
        Me.WinMenuEditarDescuentosPersonales.Name = "WinMenuEditarDescuentosPersonales"
        '
        'WinMenuEditarCuentas
        '
        Me.WinMenuEditarCuentas.Name = "WinMenuEditarCuentas"
        '
        'WinMenuEditarTelefonos
        '
        Me.WinMenuEditarTelefonos.Name = "WinMenuEditarTelefonos"
        '
        'WinMenuEditarSanciones
        '
        Me.WinMenuEditarSanciones.Name = "WinMenuEditarSanciones"
        '
        'WinMenuEditarIncompatibilidades
        '
        Me.WinMenuEditarIncompatibilidades.Name = "WinMenuEditarIncompatibilidades"
        '
        'WinMenuEditarEspecialidades
        '
        Me.WinMenuEditarEspecialidades.Name = "WinMenuEditarEspecialidades"
        '
        'WinMenuEditarTitulos
        '
        Me.WinMenuEditarTitulos.Name = "WinMenuEditarTitulos"
        '
        'WinMenuEditarMails
        '
        Me.WinMenuEditarMails.Name = "WinMenuEditarMails"
        '
        'WinMenuImprimirSobres
        '
        Me.WinMenuImprimirSobres.Name = "WinMenuImprimirSobres"
        '
        'WinMenuVerDocumentos
        '
        Me.WinMenuVerDocumentos.Name = "WinMenuVerDocumentos"
        '
        'WinMenuEditarObrasHabilitados
        '
        Me.WinMenuEditarObrasHabilitados.Name = "WinMenuEditarObrasHabilitados"
        '
        'WinMenuEditarEstatusHabilitado
        '
        Me.WinMenuEditarEstatusHabilitado.Name = "WinMenuEditarEstatusHabilitado"
        '
        'WinMenuEditarSociedades
        '
        Me.WinMenuEditarSociedades.Name = "WinMenuEditarSociedades"
        '
        'WinMenuEditarDatos
        '
        Me.WinMenuEditarDatos.Name = "WinMenuEditarDatos"
        '
        'WinMenuEditarEstatusColegial
        '
        Me.WinMenuEditarEstatusColegial.Name = "WinMenuEditarEstatusColegial"
        '
        'WinMenuVerExpedientes
        '
        Me.WinMenuVerExpedientes.Name = "WinMenuVerExpedientes"
        '
        'WinMenuEditarEstatusLaboral
        '
        Me.WinMenuEditarEstatusLaboral.Name = "WinMenuEditarEstatusLaboral"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(168, 40)
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        '
        'WinMenuCambioNif
        '
        Me.WinMenuCambioNif.Name = "WinMenuCambioNif"
        '
        'WinMenuEditarAvisos
        '
        Me.WinMenuEditarAvisos.Name = "WinMenuEditarAvisos"
        '
        'WinMenuEditarDirecciones
        '
        Me.WinMenuEditarDirecciones.Name = "WinMenuEditarDirecciones"
        '
        'm_WXPcontextMenu
        '
        Me.m_WXPcontextMenu.Name = "m_WXPcontextMenu"
        Me.m_WXPcontextMenu.Controls.SetChildIndex(Me.WXPMenuFormacion, 0)
        '
        'WXPMenuFormacion
        '
        Me.WXPMenuFormacion.Name = "WXPMenuFormacion"
        Me.WXPMenuFormacion.Controls.SetChildIndex(Me.WinMenuEditarSanciones, 0)
        Me.WXPMenuFormacion.Controls.SetChildIndex(Me.WinMenuEditarIncompatibilidades, 0)
        Me.WXPMenuFormacion.Controls.SetChildIndex(Me.WinMenuEditarEspecialidades, 0)
        Me.WXPMenuFormacion.Controls.SetChildIndex(Me.WinMenuEditarTitulos, 0)
        '
        'FormFichaArquitecto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 691)
        Me.Name = "FormFichaArquitecto"
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.m_WXPcontextMenu.ResumeLayout(False)
        Me.WXPMenuFormacion.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
