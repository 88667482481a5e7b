/*
 * Numeric codes for seal kinds; the values have gaps and none is 0.
 */
namespace AldeVex.CEv2.Parametrizaciones
{
    public enum TipoSellado
    {
        Visado = 1,
        RegistroCustodia = 12,
        Enlace = 13,
        EnlaceDocParcial = 14,
        Borrador =4
    }
}
