using System.IO;

namespace NFe.Danfe.Html
{
    /// <summary>
    /// The DANFE page templates, embedded from Resources/*.html.
    /// </summary>
    internal static class Resource
    {
        internal static string danfe_model_55_nfe_page_one => Ler("danfe_model_55_nfe_page_one");

        internal static string danfe_model_55_nfe_page_next => Ler("danfe_model_55_nfe_page_next");

        private static string Ler(string nome)
        {
            using (var stream = typeof(Resource).Assembly.GetManifestResourceStream("NFe.Danfe.Html." + nome + ".html"))
            using (var reader = new StreamReader(stream))
                return reader.ReadToEnd();
        }
    }
}
