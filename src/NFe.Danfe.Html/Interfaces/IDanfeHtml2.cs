using System.Threading.Tasks;

namespace NFe.Danfe.Html.Interfaces
{
    public interface IDanfeHtml2
    {
        string TipoDanfe { get; }

        Task<Documento> ObterDocHtmlAsync();
    }

    /// <summary>
    /// The rendered DANFE: one HTML fragment holding every page.
    /// </summary>
    public class Documento
    {
        public string Html { get; set; }
    }
}
