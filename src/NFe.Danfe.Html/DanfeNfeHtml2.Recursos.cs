using System.Collections.Generic;
using System.Text;

namespace NFe.Danfe.Html
{
    public partial class DanfeNfeHtml2
    {
        // The logo and watermark art is missing: each is a blank (transparent 1x1) PNG placeholder.
        private const string ImagemEmBranco = "data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR4nGP4//8/AwAI/AL+p5qgoAAAAABJRU5ErkJggg==";

        /// <summary>
        /// Replaces every occurrence of each tag; a null value removes the tag.
        /// </summary>
        private static string Substituir(string html, Dictionary<string, string> dictionaryReplace)
        {
            var sb = new StringBuilder(html);
            foreach (var tag in dictionaryReplace)
                sb.Replace(tag.Key, tag.Value ?? string.Empty);
            return sb.ToString();
        }

        private string LogoNFeBase64()
        {
            return ImagemEmBranco;
        }

        private string ImagemNfeCancelada()
        {
            return ImagemEmBranco;
        }

        private string ImagemNfeHomologacao()
        {
            return ImagemEmBranco;
        }
    }
}
