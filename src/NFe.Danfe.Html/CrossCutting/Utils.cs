using System.Globalization;
using System.Linq;
using System.Text;

namespace NFe.Danfe.Html.CrossCutting
{
    /// <summary>
    /// Brazilian formats printed on the DANFE.
    /// </summary>
    public static class Utils
    {
        private static readonly CultureInfo PtBr = new CultureInfo("pt-BR");

        private static string Digitos(string valor)
        {
            return new string((valor ?? string.Empty).Where(char.IsDigit).ToArray());
        }

        /// <summary>
        /// "1133334444" gives "(11) 3333-4444" and "11933334444" gives "(11) 93333-4444"; a number
        /// without area code keeps only the hyphen. Other lengths come back as they were.
        /// </summary>
        public static string FormatarTelefone(string telefone)
        {
            var digitos = Digitos(telefone);
            switch (digitos.Length)
            {
                case 8:
                case 9:
                    return digitos.Insert(digitos.Length - 4, "-");
                case 10:
                case 11:
                    return "(" + digitos.Substring(0, 2) + ") " + digitos.Substring(2).Insert(digitos.Length - 6, "-");
                default:
                    return telefone;
            }
        }

        /// <summary>
        /// Splits the text into groups of the given size, e.g. an access key in groups of 4.
        /// </summary>
        public static string FormatarEspaco(string texto, int tamanhoGrupo)
        {
            var sb = new StringBuilder();
            for (var i = 0; i < (texto ?? string.Empty).Length; i += tamanhoGrupo)
            {
                if (sb.Length > 0)
                    sb.Append(' ');
                sb.Append(texto.Substring(i, System.Math.Min(tamanhoGrupo, texto.Length - i)));
            }

            return sb.ToString();
        }

        /// <summary>
        /// 14 digits as CNPJ (12.345.678/0001-90), 11 as CPF (123.456.789-01); anything else is
        /// returned as it was, and null as an empty string.
        /// </summary>
        public static string FormatarCnpjCpf(string documento)
        {
            var digitos = Digitos(documento);
            if (digitos.Length == 14)
                return long.Parse(digitos).ToString(@"00\.000\.000\/0000\-00", CultureInfo.InvariantCulture);
            if (digitos.Length == 11)
                return long.Parse(digitos).ToString(@"000\.000\.000\-00", CultureInfo.InvariantCulture);
            return documento ?? string.Empty;
        }

        /// <summary>
        /// Totals: two decimals with the Brazilian separators, e.g. 1234.5 gives "1.234,50".
        /// </summary>
        public static string FormatarNumeroDanfe(decimal valor)
        {
            return valor.ToString("#,##0.00", PtBr);
        }

        /// <summary>
        /// Item values: at least two decimals and up to four, e.g. 1.23456 gives "1,2346".
        /// </summary>
        public static string FormatarNumero(decimal valor)
        {
            return valor.ToString("#,##0.00##", PtBr);
        }

        /// <summary>
        /// Quantities: always four decimals, e.g. 2 gives "2,0000".
        /// </summary>
        public static string FormatarNumeroQuantidadeDanfe(decimal valor)
        {
            return valor.ToString("#,##0.0000", PtBr);
        }

        public static string Truncar(string texto, int tamanhoMaximo)
        {
            if (string.IsNullOrEmpty(texto) || texto.Length <= tamanhoMaximo)
                return texto ?? string.Empty;
            return texto.Substring(0, tamanhoMaximo);
        }
    }
}
