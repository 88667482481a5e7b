Public Module Constantes
  'Esta constante se usa cada vez que hay que leer de sql remoto desde código
  Public Const BD_NAVISION As String = "dynamicsnav"

  ''' <summary>
  ''' Every table name below embeds this company name, so changing it renames all of them.
  ''' </summary>
  Public Const EMPRESA_NAVISION As String = "TORTAFEN"

  ''' <summary>
  ''' Each name has the form database..[company$table]. For example, the customer table becomes
  ''' dynamicsnav..[TORTAFEN$Customer]. The empty schema part falls back to the default schema.
  ''' </summary>
  Public Const NAVISION_TABLA_CONCEPTOS As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$TORTAFEN File Concept]"

  Public Const NAVISION_TABLA_DATOS_FACTURACION_OTROS_PROFESIONALES As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$TORTAFEN Datos Facturacion]"
  Public Const NAVISION_TABLA_CONCEPTOS_INFO_IDs As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$TORTAFEN Information]"
  Public Const NAVISION_TABLA_DOCUMENTOS_REQUISITOS_EC_SATISFECHOS As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$TORTAFEN Satisfied Economic Req_]"

  Public Const NAVISION_TABLA_ECONOMIC_CONCEPTOS As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$TORTAFEN Economic Concept]"


  Public Const NAVISION_TABLA_METODOS_PAGO As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$Payment Method]"
  Public Const NAVISION_TABLA_CUENTAS As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$Customer Bank Account]"
  Public Const NAVISION_TABLA_CLIENTES As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$Customer]"
  Public Const NAVISION_TABLA_COLEGIADO_CONFIGURACION As String = BD_NAVISION & ".." & "[" & EMPRESA_NAVISION & "$Cliente Conf_ Colegial]"

  Public Const NAVISION_TIPO_CONFIGURACION_DESCUENTO_EN_CUOTA_POR_NO_SUPERVISION_TECNICA As Integer = 4
End Module
