namespace NFe.Danfe.Html.CrossCutting
{
    /// <summary>
    /// Situation of the NF-e. The service names (Autorizado, Cancelado, Denegado) and the
    /// watermark names (Autorizada, Cancelada, Negada) are the same states.
    /// </summary>
    public enum Status
    {
        Desconhecido,
        Autorizado,
        Autorizada = Autorizado,
        Cancelado,
        Cancelada = Cancelado,
        Denegado,
        Negada = Denegado,
        Duplicada,
        NaoAuotorizada,
        EsperandoAutorizacao,
        Recusada
    }
}
