/*
 * Builds a DANFE as one HTML string from the DanfeNFe given to the constructor, filling bracketed
 * tags such as [nl_invoice] in embedded HTML templates with values from the model.
 * ObterDocHtmlAsync runs MontarDanfe on a worker thread. MontarDanfe splits the products into
 * pages: a page-one template carries the receipt stub, header, recipient, invoices, taxes,
 * carrier, additional info and credits, and each following page carries only the header,
 * recipient, credits and products. Each page is inserted into the previous page's [next-page] tag,
 * and the last leftover tag is then removed. The row counts per page are computed once per
 * instance and cached in two fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using NetBarcode;
using NFe.Danfe.Html.CrossCutting;
using NFe.Danfe.Html.Dominio;
using NFe.Danfe.Html.Interfaces;
using Type = NetBarcode.Type;

namespace NFe.Danfe.Html
{
    public partial class DanfeNfeHtml2 : IDanfeHtml2
    {
        /// <summary>
        /// The note model that every section builder reads; MontarPaginaInicial and
        /// MontarPaginaSubsequente use this field, not a parameter.
        /// </summary>
        public readonly Dominio.DanfeNFe _danfe;

        /// <summary>
        /// Número de linha da primeira página do relatório
        /// </summary>
        private int _qtdLinhasPrimeiraPagina;

        /// <summary>
        /// Número de linha da página subsequente do relatório
        /// </summary>
        private int _qtdLinhasPaginaSubsequente;

        /// <summary>
        /// Identificador do tipo de DANFE
        /// </summary>
        public string TipoDanfe => "NFe";

        /// <summary>
        /// Only stores the model; no layout work happens until ObterDocHtmlAsync is called.
        /// </summary>
        public DanfeNfeHtml2(Dominio.DanfeNFe danfe)
        {
            _danfe = danfe;
        }

        /// <summary>
        /// Runs the whole synchronous build on the thread pool and wraps the HTML in a Documento;
        /// any exception from the build surfaces through the returned task.
        /// </summary>
        public Task<Documento> ObterDocHtmlAsync()
        {
            return Task.Run(() =>
            {
                var html = MontarDanfe(_danfe);
                return new Documento {Html = html};
            });

        }


        #region Danfe HTML Generate

        /// <summary>
        /// Fills the receipt stub's invoice number and series; it runs only on the page-one
        /// template, before the header pass.
        /// </summary>
        private string MontarCanhotoRecibo(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            dictionaryReplace.Add("[nl_invoice]", Codificar(danfeNFe.NumNota));
            dictionaryReplace.Add("[ds_invoice_serie]", Codificar(danfeNFe.SerieNota));

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// HTML-encodes user text so characters such as &lt; and &amp; render literally inside the
        /// templates.
        /// </summary>
        private static string Codificar(string texto)
        {
            return WebUtility.HtmlEncode(texto);
        }

        /// <summary>
        /// Fills the header tags shared by every page, including the page counter; atualPage and
        /// totalPages are inserted as given, without encoding.
        /// </summary>
        private string MontarCabecalho(Dominio.DanfeNFe danfeNFe, string nfeHtml, string atualPage = "1", string totalPages = "1")
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            // The logo value goes in unencoded, so it must already be a usable image source; with
            // no emitter logo the value from LogoNFeBase64 is used.
            dictionaryReplace.Add("[url_logo]", !string.IsNullOrEmpty(danfeNFe.Emitente.Logo) ? danfeNFe.Emitente.Logo : this.LogoNFeBase64());
            dictionaryReplace.Add("[ds_company_issuer_name]", Codificar(danfeNFe.Emitente.Nome));
            var endereco = danfeNFe.Emitente.Endereco.NomeEnd + " " + danfeNFe.Emitente.Endereco.Num;
            var telefone = !string.IsNullOrWhiteSpace(danfeNFe.Emitente.Endereco.Tel) ? Utils.FormatarTelefone(danfeNFe.Emitente.Endereco.Tel) ?? "" : "";
            var bairro = danfeNFe.Emitente.Endereco.Bairro ?? "";
            var cep = danfeNFe.Emitente.Endereco.Cep ?? "";
            var munic = danfeNFe.Emitente.Endereco.Cidade ?? "";
            var uf = danfeNFe.Emitente.Endereco.Uf ?? "";

            // Nature of operation is uppercased and cut to its first 55 characters, so a
            // 60-character text loses its last 5; blank or null gives an empty string.
            var natOperacao = string.IsNullOrWhiteSpace(danfeNFe.NatOperacao) ? "" : (danfeNFe.NatOperacao.Length > 55 ? danfeNFe.NatOperacao?.ToUpper().Substring(0, 55) : danfeNFe.NatOperacao?.ToUpper());

            dictionaryReplace.Add("[ds_company_address]", Codificar(endereco));
            dictionaryReplace.Add("[ds_company_neighborhood]", Codificar(bairro));
            dictionaryReplace.Add("[nu_company_cep]", Codificar(cep));
            dictionaryReplace.Add("[ds_company_city_name]", Codificar(munic));
            dictionaryReplace.Add("[ds_company_uf]", Codificar(uf));
            dictionaryReplace.Add("[nl_company_phone_number]", Codificar(telefone));
            // With no access key, both the formatted key text and the barcode image become empty
            // instead of failing.
            dictionaryReplace.Add("[ds_danfe]", string.IsNullOrEmpty(danfeNFe.Chave) ? string.Empty : Codificar(Utils.FormatarEspaco(danfeNFe.Chave, 4)));
            // The barcode is built from the raw key, not the spaced text used for display.
            dictionaryReplace.Add("[BarCode]", string.IsNullOrEmpty(danfeNFe.Chave) ? string.Empty : MontarCodigoBarras(danfeNFe.Chave));
            dictionaryReplace.Add("[nl_invoice]", Codificar(danfeNFe.NumNota));
            dictionaryReplace.Add("[ds_invoice_serie]", Codificar(danfeNFe.SerieNota));
            dictionaryReplace.Add("[ds_code_operation_type]", Codificar(danfeNFe.TipoOper));
            dictionaryReplace.Add("[actual_page]", atualPage);
            dictionaryReplace.Add("[total_pages]", totalPages);
            dictionaryReplace.Add("[_ds_transaction_nature]", Codificar(natOperacao));
            // A missing authorization protocol prints as " - ".
            dictionaryReplace.Add("[ds_protocol]", Codificar(danfeNFe.ProtocoloUso ?? " - "));
            dictionaryReplace.Add("[nl_company_ie]", Codificar(danfeNFe.Emitente.Ie));
            dictionaryReplace.Add("[nl_company_ie_st]", Codificar(danfeNFe.IeSt ?? string.Empty));
            dictionaryReplace.Add("[nl_company_cnpj_cpf]", Codificar(Utils.FormatarCnpjCpf(danfeNFe.Emitente.CnpjCpf)));

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Fills the tax-total tags; nullable totals map to null when absent, and the ICMS FCP and
        /// import tags are always fixed as "0" and "".
        /// </summary>
        private string MontarImposto(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            dictionaryReplace.Add("[tot_bc_icms]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vBCIMS));
            dictionaryReplace.Add("[tot_icms]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vICMS));
            // The cast is only reached when the nullable has a value, so a missing ICMS ST base
            // produces null for this tag.
            dictionaryReplace.Add("[tot_bc_icms_st]", danfeNFe.Imposto.vBCICMSST != null ? Utils.FormatarNumeroDanfe((decimal)danfeNFe.Imposto.vBCICMSST) : null);
            dictionaryReplace.Add("[tot_icms_st]", danfeNFe.Imposto.vICMSST != null ? Utils.FormatarNumeroDanfe((decimal)danfeNFe.Imposto.vICMSST) : null);
            dictionaryReplace.Add("[tot_icms_fcp]", "0");
            dictionaryReplace.Add("[vl_total_prod]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vProd));
            dictionaryReplace.Add("[vl_shipping]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vFrete));
            dictionaryReplace.Add("[vl_insurance]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vSeg));
            dictionaryReplace.Add("[vl_discount]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vDesc));
            dictionaryReplace.Add("[vl_other_expense]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vOutro));
            dictionaryReplace.Add("[tot_total_ipi_tax]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vIpi));
            dictionaryReplace.Add("[vl_total]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vNF));
            dictionaryReplace.Add("[ApproximateTax]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vTotTrib));
            dictionaryReplace.Add("[tot_icms_pis]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vPis));
            dictionaryReplace.Add("[tot_icms_cofins]", Utils.FormatarNumeroDanfe(danfeNFe.Imposto.vCofins));
            dictionaryReplace.Add("[vICMSUFRemet]", danfeNFe.Imposto.vICMSUFRemet != null ? Utils.FormatarNumeroDanfe((decimal)danfeNFe.Imposto.vICMSUFRemet) : null);
            dictionaryReplace.Add("[vICMSUFDest]", danfeNFe.Imposto.vICMSUFDest != null ? Utils.FormatarNumeroDanfe((decimal)danfeNFe.Imposto.vICMSUFDest) : null);
            dictionaryReplace.Add("[vImport]", "");

            //Caso Existam os dados do ISSQN
            var im = danfeNFe.ISsqn?.Im;
            // Every ISSQN value comes through the null-conditional operator, so a note without
            // ISSQN data yields nulls for these tags and no exception.
            var vTotServ = danfeNFe.ISsqn?.ValorIssqn;
            var baseCalculoIssqn = danfeNFe.ISsqn?.BaseCalculo;
            var vIssqn = danfeNFe.ISsqn?.ValorIssqn;

            dictionaryReplace.Add("[ds_company_im]", Codificar(im));
            dictionaryReplace.Add("[vl_total_serv]", vTotServ != null ? vTotServ.ToString() : null);
            dictionaryReplace.Add("[tot_bc_issqn]", baseCalculoIssqn != null ? baseCalculoIssqn.ToString() : null);
            dictionaryReplace.Add("[tot_issqn]", vIssqn != null ? vIssqn.ToString() : null);

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Replaces the [duplicates] tag with the invoice list built by MontarItensFaturas.
        /// </summary>
        private string MontarFaturas(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            var itensFaturas = MontarItensFaturas(danfeNFe);
            dictionaryReplace.Add("[duplicates]", itensFaturas);

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Fills the recipient block; dates are written as dd/MM/yyyy and the time as HH:mm:ss.
        /// </summary>
        private string MontarDestinatarioEmitente(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            var endereco = danfeNFe.Destinatario.Endereco.NomeEnd + " " + danfeNFe.Destinatario.Endereco.Num;
            var telefone = !string.IsNullOrWhiteSpace(danfeNFe.Destinatario.Endereco.Tel) ? Utils.FormatarTelefone(danfeNFe.Destinatario.Endereco.Tel) ?? "" : "";
            var bairro = danfeNFe.Destinatario.Endereco.Bairro ?? "";
            var cep = danfeNFe.Destinatario.Endereco.Cep ?? "";
            var munic = danfeNFe.Destinatario.Endereco.Cidade ?? "";
            var uf = danfeNFe.Destinatario.Endereco.Uf ?? "";
            var ie = danfeNFe.Destinatario.Ie ?? "";
            var dataEmissao = danfeNFe.DataEmissao.ToString("HH:mm:ss");
            var dataEntradaSaida = danfeNFe.DataEntSaida?.ToString("HH:mm:ss");
            // For operation type "0" the displayed time is the issue time; for any other type it
            // is the entry/exit time, which is null when DataEntSaida is null and then prints as
            // "".
            var horaSaidaEntradaLabel = danfeNFe.TipoOper == "0" ? dataEmissao : dataEntradaSaida;

            dictionaryReplace.Add("[ds_client_receiver_name]", Codificar(danfeNFe.Destinatario.Nome?.ToUpper()));
            dictionaryReplace.Add("[nl_client_cnpj_cpf]", Codificar(Utils.FormatarCnpjCpf(danfeNFe.Destinatario.CnpjCpf)));
            dictionaryReplace.Add("[dt_invoice_issue]", danfeNFe.DataEmissao.ToString("dd/MM/yyyy"));
            dictionaryReplace.Add("[ds_client_address]", Codificar(endereco));
            dictionaryReplace.Add("[ds_client_neighborhood]", Codificar(bairro));
            dictionaryReplace.Add("[nu_client_cep]", Codificar(cep));
            dictionaryReplace.Add("[dt_input_output]", danfeNFe.DataEntSaida?.ToString("dd/MM/yyyy"));
            dictionaryReplace.Add("[ds_client_city_name]", Codificar(munic));
            dictionaryReplace.Add("[nl_client_phone_number]", Codificar(telefone));
            dictionaryReplace.Add("[ds_client_uf]", Codificar(uf));
            dictionaryReplace.Add("[ds_client_ie]", Codificar(ie));
            dictionaryReplace.Add("[hr_input_output]", horaSaidaEntradaLabel ?? "");
            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Concatenates one inline text run per invoice, each with number, due date and value.
        /// </summary>
        private string MontarItensFaturas(Dominio.DanfeNFe danfeNFe)
        {
            StringBuilder sbTdsFaturas = new StringBuilder();
            // The separator is used only when there are two or more invoices, and it is appended
            // after every item, including the last, so two invoices give "A | B | ". No invoices
            // give an empty string.
            var limitador = danfeNFe.Faturas.Count > 1 ? " | " : "";

            foreach (var fat in danfeNFe.Faturas)
            {
                string numFaturaParagraph  = $"<strong>N Fat.º: {Codificar(fat.NumFatura?.ToString())} </strong> &nbsp";
                string vencimentoParagraph = $"<strong>Vencimento: {fat.DataVencimento:dd/MM/yyyy} </strong> &nbsp";
                string valorParagraph      = $"<strong>Valor: {Utils.FormatarNumeroDanfe(fat.Valor)} </strong> &nbsp";
                sbTdsFaturas.Append(numFaturaParagraph  + " " + vencimentoParagraph  + " " + valorParagraph  + " " + limitador);
            }

            return sbTdsFaturas.ToString();
        }

        /// <summary>
        /// Encodes the key as a Code128B barcode and returns it as a PNG data URI for an img src.
        /// </summary>
        private string MontarCodigoBarras(string nFeId)
        {
            var b = new Barcode(nFeId, Type.Code128B);

            // The prefix keeps a space after the comma before the base64 payload.
            return "data:image/png;base64, " + b.GetBase64Image();
        }

        /// <summary>
        /// Fills the carrier and volume tags; each value starts from a default so a note without
        /// carrier or volume data still renders.
        /// </summary>
        private string MontarTransportadora(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            // Defaults used when there is no carrier: empty texts and freight code "0".
            var endereco = "";
            var frete = "0";
            var bairro = "";
            var cidade = "";
            var uf = "";
            var ie = "";
            var qtd = 0M;
            var especie = "";
            var marca = "";
            var numeroVolume = "";
            decimal pesoLiq = 0;
            decimal pesoBruto = 0;

            // The carrier fields are read only when a carrier exists; other tags below read the
            // carrier with ?. directly.
            if (danfeNFe.Transportadora != null)
            {
                endereco = danfeNFe.Transportadora?.Endereco.NomeEnd + " " + danfeNFe.Transportadora?.Endereco.Num;
                // Freight code is "0" only when FretePorConta is exactly "Emitente"; any other
                // value, including null, gives "1".
                frete = danfeNFe.Transportadora?.FretePorConta == "Emitente" ? "0" : "1";
                bairro = danfeNFe.Transportadora?.Endereco.Bairro ?? "";
                cidade = danfeNFe.Transportadora?.Endereco.Cidade ?? "";
                uf = danfeNFe.Transportadora?.Endereco.Uf ?? "";
                ie = danfeNFe.Transportadora?.Ie ?? "";
            }

            // Only the first volume is shown; additional volumes are ignored, and a null or empty
            // list keeps the zero defaults.
            var volume = danfeNFe.Volumes?.FirstOrDefault();
            if (volume != null)
            {
                qtd = volume?.Quantidade ?? 0;
                especie = volume?.Especie ?? "";
                marca = volume?.Marca ?? "";
                numeroVolume = volume?.NumeroVolume ?? "";
                pesoLiq = volume?.PesoLiq ?? 0;
                pesoBruto = volume?.PesoBruto ?? 0;
            }

            dictionaryReplace.Add("[ds_transport_carrier_name]", Codificar(danfeNFe?.Transportadora?.Nome));
            dictionaryReplace.Add("[ds_transport_code_shipping_type]", frete);
            dictionaryReplace.Add("[ds_transport_rntc]", Codificar(danfeNFe.Transportadora?.CodAntt));
            dictionaryReplace.Add("[ds_transport_vehicle_plate]", Codificar(danfeNFe.Transportadora?.Placa));
            dictionaryReplace.Add("[ds_transport_vehicle_uf]", Codificar(danfeNFe.Transportadora?.Endereco.Uf));
            dictionaryReplace.Add("[nl_transport_cnpj_cpf]", Codificar(Utils.FormatarCnpjCpf(danfeNFe.Transportadora?.CnpjCpf)));
            // The neighborhood is appended to the street and number in one cell, with no separate
            // neighborhood tag.
            dictionaryReplace.Add("[ds_transport_address]", Codificar(endereco + " " + bairro));
            dictionaryReplace.Add("[ds_transport_city]", Codificar(cidade));
            dictionaryReplace.Add("[ds_transport_uf]", Codificar(uf));
            dictionaryReplace.Add("[ds_transport_ie]", Codificar(ie));
            dictionaryReplace.Add("[nu_transport_amount_transported_volumes]", qtd.ToString());
            dictionaryReplace.Add("[ds_transport_type_volumes_transported]", Codificar(especie));
            dictionaryReplace.Add("[ds_transport_mark_volumes_transported]", Codificar(marca));
            dictionaryReplace.Add("[ds_transport_number_volumes_transported]", Codificar(numeroVolume));
            dictionaryReplace.Add("[vl_transport_gross_weight]", pesoBruto.ToString());
            dictionaryReplace.Add("[vl_transport_net_weight]", pesoLiq.ToString());

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Inserts the encoded complementary information into the additional information box.
        /// </summary>
        private string MontarInformacoesAdicionais(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            dictionaryReplace.Add("[ds_additional_information]", Codificar(danfeNFe.Inf.InfComplementares));

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Inserts the credits text into the [credits] tag exactly as provided, without encoding.
        /// </summary>
        private string MontarCreditos(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            dictionaryReplace.Add("[credits]", danfeNFe.Creditos);

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Decides how many products fit on page one from the length of their descriptions: 12 rows
        /// normally, 7 when long descriptions would overflow.
        /// </summary>
        private int ObterQuantidadeLinhasPrimeiraPagina(IList<Produto> produtos)
        {
            var maximoCaracteresPrimeiraPagina = 800;
            var mediumQtdLinhasPrimeiraPagina = 7;
            var qtdLinhasPrimeiraPagina = 12;

            // Zero means not computed yet; once set, the value is reused, so later calls for this
            // instance ignore their argument.
            if (_qtdLinhasPrimeiraPagina != 0)
                return _qtdLinhasPrimeiraPagina;

            // Measures the first 12 products. For example, 12 descriptions of 70 characters each
            // total 840, which exceeds 800, so page one takes 7 rows. Fewer than 12 products just
            // sum what exists.
            var qtdCaracteresPrimeiraPagina = ObterQuantidadeCaracteresCampoDescricaoProduto(produtos, 0, qtdLinhasPrimeiraPagina);
            if (qtdCaracteresPrimeiraPagina <= maximoCaracteresPrimeiraPagina)
            {
                _qtdLinhasPrimeiraPagina = qtdLinhasPrimeiraPagina;
                return qtdLinhasPrimeiraPagina;
            }
            else
            {
                _qtdLinhasPrimeiraPagina = mediumQtdLinhasPrimeiraPagina;
                return mediumQtdLinhasPrimeiraPagina;
            }
        }

        /// <summary>
        /// Obtem a quantidade de linhas de itens que a página subsequente pode conter, com base nos itens = produtos informados
        /// </summary>
        /// <param name="produtos"></param>
        /// <returns></returns>
        private int ObterQuantidadeLinhasPaginasSubsequentes(IList<Produto> produtos)
        {
            // Rows per following page: 50 normally, 24 when descriptions are long.
            var mediumQtdLinhasPaginaSubsequente = 24;
            var qtdLinhasPaginaSubsequente = 50;

            // Cached like the page-one count, using zero as the not-yet-computed marker.
            if (_qtdLinhasPaginaSubsequente != 0)
                return _qtdLinhasPaginaSubsequente;

            // The page-one count decides where the sample starts, so products already placed on
            // page one are not measured.
            var qtdLinhasPagina = ObterQuantidadeLinhasPrimeiraPagina(produtos);

            // Only the 50 products after page one are measured, and the result applies to every
            // following page; a total above 3000 characters, for example 50 × 70 = 3500, drops
            // every later page to 24 rows.
            var qtdMaximoCaracteres = ObterQuantidadeCaracteresCampoDescricaoProduto(produtos, qtdLinhasPagina, qtdLinhasPaginaSubsequente);
            if (qtdMaximoCaracteres <= 3000)
            {
                _qtdLinhasPaginaSubsequente = qtdLinhasPaginaSubsequente;
                return qtdLinhasPaginaSubsequente;
            }
            else
            {
                _qtdLinhasPaginaSubsequente = mediumQtdLinhasPaginaSubsequente;
                return mediumQtdLinhasPaginaSubsequente;
            }
        }

        /// <summary>
        /// Sums description lengths in the window [skip, skip+take); a window past the end of the
        /// list sums to 0.
        /// </summary>
        private int ObterQuantidadeCaracteresCampoDescricaoProduto(IList<Produto> produtos, int skip, int take)
        {
            return produtos.Skip(skip).Take(take).Sum(n => n.Descricao.Length);
        }

        /// <summary>
        /// Obtem a quantidade máxima de página que o relatório pode possuír
        /// depois que gerado
        /// </summary>
        private int ObterQuantidadeMaximaPaginas(IList<Produto> produtos)
        {
            // The list is materialized by callers, so Count() does not re-enumerate the source.
            var totalItens = produtos.Count();
            var qtdPrimeiraPagina = ObterQuantidadeLinhasPrimeiraPagina(produtos);
            var qtdLinhasPaginaSubsequente = ObterQuantidadeLinhasPaginasSubsequentes(produtos);
            // Pages = ceil((items − page-one rows) / rows per later page) + 1. For 30 items with
            // 12 and 50: ceil(18/50) = 1, giving 2 pages. For 62 items: ceil(50/50) = 1, still 2.
            // With fewer items than page one holds, the ratio lies between −0.5 and 0 and rounds
            // up to 0, giving 1 page.
            return (int)Math.Ceiling((totalItens - qtdPrimeiraPagina) / (double)qtdLinhasPaginaSubsequente) + 1;
        }

        /// <summary>
        /// Assembles all pages by nesting: each page's HTML replaces [next-page] in the accumulated
        /// document, so the result is one string holding every page in order.
        /// </summary>
        private string MontarDanfe(Dominio.DanfeNFe danfeNfe)
        {
            StringBuilder sbPaginaSubsequentes = new StringBuilder();

            int paginaAtual = 1;
            // Computed before the page count so the cache is filled with the same value the
            // page-count formula reads.
            var qtLinhas = ObterQuantidadeLinhasPrimeiraPagina(danfeNfe.Produtos.ToList());
            var qPages = ObterQuantidadeMaximaPaginas(danfeNfe.Produtos.ToList());
            var paginaProdutos = danfeNfe.Produtos.Take(qtLinhas).ToList();

            var paginaInicial = MontarPaginaInicial(paginaProdutos, paginaAtual.ToString(), qPages.ToString());
            paginaInicial = MontarMarcaDagua(danfeNfe, paginaInicial);

            // A single page needs no nesting; only the leftover [next-page] tag is removed.
            if (qPages == 1)
            {
                //html à ser exibido
                return FinalizarProcesso(paginaInicial);
            }

            // Returns the cached value already set while computing qPages.
            var qtItensPaginaSubsequente = ObterQuantidadeLinhasPaginasSubsequentes(danfeNfe.Produtos.ToList());

            var skipSubsequente = qtLinhas;
            // Runs qPages − 1 times, producing pages 2 through qPages, each taking the next slice
            // of products.
            for (var p = 0; p < qPages - 1; p++)
            {
                paginaAtual++;

                var produtos = danfeNfe.Produtos.Skip(skipSubsequente).Take(qtItensPaginaSubsequente).ToList();
                var paginaSubsequente = MontarPaginaSubsequente(produtos, paginaAtual.ToString(), qPages.ToString());
                paginaSubsequente = MontarMarcaDagua(danfeNfe, paginaSubsequente);

                // The first following page is inserted into page one; later pages are inserted
                // into the document accumulated so far.
                if (p == 0)
                {
                    //Primeira paginasubsequente deve adicionar o conteúdo diretamente na página inicial
                    var docHtml = AdicionarProximaPagina(paginaInicial, paginaSubsequente);
                    //Adicionando no StringBuilder como a página final
                    sbPaginaSubsequentes.Append(docHtml);
                }
                else
                {
                    // The new page lands wherever [next-page] remains in the accumulated HTML, so
                    // the chain continues only if each inserted page brings its own tag.
                    var paginaAnterior = sbPaginaSubsequentes.ToString();
                    var docHtml = AdicionarProximaPagina(paginaAnterior, paginaSubsequente);
                    sbPaginaSubsequentes.Clear();
                    //Adicionando no StringBuilder como a página final
                    sbPaginaSubsequentes.Append(docHtml);
                    //O restante das páginas subsequentes serão adicionadas na última página renderizada, criando assim uma página que conterá todas as páginas
                }

                // Advances the product window by the fixed later-page size; the last slice may be
                // shorter.
                skipSubsequente += qtItensPaginaSubsequente;
            }

            //html à ser exibido
            return FinalizarProcesso(sbPaginaSubsequentes.ToString());
        }

        /// <summary>
        /// Removes the last unused [next-page] tag so it does not appear in the output.
        /// </summary>
        private string FinalizarProcesso(string htmlPage)
        {
            return RemoveTag("[next-page]", htmlPage);
        }

        /// <summary>
        /// Replaces a tag with an empty string through the same substitution path as the section
        /// builders.
        /// </summary>
        private string RemoveTag(string tag, string htmlPage)
        {
            var dictionaryReplace = new Dictionary<string, string>();
            dictionaryReplace.Add(tag, "");

            return LerTemplateEsubstituirTags(htmlPage, dictionaryReplace);
        }

        /// <summary>
        /// Puts the next page's full HTML in place of the [next-page] tag of the previous HTML.
        /// </summary>
        private string AdicionarProximaPagina(string paginaAnterior, string paginaProxima)
        {
            var dictionaryReplace = new Dictionary<string, string>();
            dictionaryReplace.Add("[next-page]", paginaProxima);

            return LerTemplateEsubstituirTags(paginaAnterior, dictionaryReplace);
        }

        /// <summary>
        /// Chooses the watermark image for the [marca_dagua] tag. It runs on each page before that
        /// page is nested, so the tag in an earlier page is not filled again by a later pass.
        /// </summary>
        private string MontarMarcaDagua(Dominio.DanfeNFe danfeNFe, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();
            var imgMarcaDagua = "";
            // In production, only Cancelada and NaoAuotorizada get an image; every other status
            // leaves the watermark empty.
            if (danfeNFe.Producao)
            {
                switch (danfeNFe.Status)
                {
                    case Status.Autorizada:
                        imgMarcaDagua = "";
                        break;
                    case Status.Cancelada:
                        imgMarcaDagua = "<img class=\"imgCanceled\" src=\"" + ImagemNfeCancelada() + "\" alt=\"\" />";
                        break;
                    case Status.NaoAuotorizada:
                        imgMarcaDagua = "<img class=\"imgCanceled\" src=\"" + ImagemNfeHomologacao() + "\" alt=\"\" />";
                        break;
                    case Status.EsperandoAutorizacao:
                        imgMarcaDagua = "";
                        break;
                    case Status.Negada:
                        imgMarcaDagua = "";
                        break;
                    case Status.Recusada:
                        imgMarcaDagua = "";
                        break;
                    default:
                        imgMarcaDagua = "";
                        break;
                }
            }
            else
            {
                // Outside production every page gets the homologation image with the imgNull
                // class, whatever the status.
                imgMarcaDagua = "<img class=\"imgNull\" src=\"" + ImagemNfeHomologacao() + "\" alt=\"\" />";
            }

            // Unlike the other builders, this calls Substituir directly rather than
            // LerTemplateEsubstituirTags.
            dictionaryReplace.Add("[marca_dagua]", imgMarcaDagua);

            return Substituir(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Fills the page-one template in a fixed order of section passes, each feeding its output
        /// to the next, and finally inserts the product rows.
        /// </summary>
        private string MontarPaginaInicial(List<Produto> produtos, string paginaAtual, string qtdPaginasTotal)
        {
            var nfeHtml = Resource.danfe_model_55_nfe_page_one;
            // The stub pass runs first, on the raw page-one template; the following-page template
            // never gets it.
            var htmlCanhoto = MontarCanhotoRecibo(_danfe, nfeHtml);
            var htmlCabecalho = MontarCabecalho(_danfe, htmlCanhoto, paginaAtual, qtdPaginasTotal);
            var htmlDestinatario = MontarDestinatarioEmitente(_danfe, htmlCabecalho);
            var htmlFaturas = MontarFaturas(_danfe, htmlDestinatario);
            var htmlImposto = MontarImposto(_danfe, htmlFaturas);
            var htmlTransportadora = MontarTransportadora(_danfe, htmlImposto);
            var htmlinformacoesAdicionais = MontarInformacoesAdicionais(_danfe, htmlTransportadora);
            var htmlCreditos = MontarCreditos(_danfe, htmlinformacoesAdicionais);

            // One table row per product on this page, concatenated in list order.
            var sbProdutos = new StringBuilder();
            foreach (var produto in produtos)
            {
                var linhaProduto = MontarLinhaTabelaProduto(produto);
                sbProdutos.Append(linhaProduto);
            }
            return MontarProduto(sbProdutos.ToString(), htmlCreditos);
        }

        /// <summary>
        /// Builds a following page from the lighter template: header, recipient, credits and
        /// products only.
        /// </summary>
        private string MontarPaginaSubsequente(List<Produto> produtos, string paginaAtual, string qtdPaginasTotal)
        {
            // An empty slice yields an empty string, so nesting it simply drops the [next-page]
            // tag of the previous page.
            if (!produtos.Any())
                return "";

            var nfeHtml = Resource.danfe_model_55_nfe_page_next;
            var htmlCabecalho = MontarCabecalho(_danfe, nfeHtml, paginaAtual, qtdPaginasTotal);
            var htmlDestinatario = MontarDestinatarioEmitente(_danfe, htmlCabecalho);
            var htmlCreditos = MontarCreditos(_danfe, htmlDestinatario);
            var sbProdutos = new StringBuilder();
            foreach (var produto in produtos)
            {
                var linhaProduto = MontarLinhaTabelaProduto(produto);
                sbProdutos.Append(linhaProduto);
            }
            return MontarProduto(sbProdutos.ToString(), htmlCreditos);
        }


        /// <summary>
        /// Inserts the already-built rows into the [itens_products] tag; the rows were encoded row
        /// by row.
        /// </summary>
        private string MontarProduto(string linhasTabelaProduto, string nfeHtml)
        {
            Dictionary<string, string> dictionaryReplace = new Dictionary<string, string>();

            dictionaryReplace.Add("[itens_products]", linhasTabelaProduto);

            return LerTemplateEsubstituirTags(nfeHtml, dictionaryReplace);
        }

        /// <summary>
        /// Renders one product as a table row from an inline template, with one cell per tag.
        /// </summary>
        private string MontarLinhaTabelaProduto(Produto produto)
        {
            var dictionaryReplace = new Dictionary<string, string>();

            // Every tag is registered with an empty default before the real values overwrite it
            // below.
            dictionaryReplace.Add("[code]", "");
            dictionaryReplace.Add("[nome]", "");
            dictionaryReplace.Add("[ncm]", "");
            dictionaryReplace.Add("[cst]", "");
            dictionaryReplace.Add("[cfop]", "");
            dictionaryReplace.Add("[und]", "");
            dictionaryReplace.Add("[qtd]", "");
            dictionaryReplace.Add("[valorUnit]", "");
            dictionaryReplace.Add("[valorTot]", "");
            dictionaryReplace.Add("[baseicms]", "");
            dictionaryReplace.Add("[valoricms]", "");
            dictionaryReplace.Add("[valoripi]", "");
            dictionaryReplace.Add("[aliqicms]", "");
            dictionaryReplace.Add("[aliqipi]", "");

            var htmlTemplateLinha = @"
            <tr>
            <td>[code]</td>
            <td>[nome]</td>
            <td>[ncm]</td>
            <td>[cst]</td>
            <td>[cfop]</td>
            <td>[und]</td>
            <td>[qtd]</td>
            <td>[valorUnit]</td>
            <td>[valorTot]</td>
            <td>[baseicms]</td>
            <td>[valoricms]</td>
            <td>[valoripi]</td>
            <td>[aliqicms]</td>
            <td>[aliqipi]</td>
            </tr>";
            dictionaryReplace["[code]"] = Codificar(produto.Codigo);
            // Descriptions are cut through Utils.Truncar with a limit of 120 before encoding,
            // which bounds the width of the description cell.
            dictionaryReplace["[nome]"] = Codificar(Utils.Truncar(produto.Descricao, 120));
            dictionaryReplace["[ncm]"] = Codificar(produto.Ncm);
            dictionaryReplace["[cst]"] = Codificar(produto.Cst);
            dictionaryReplace["[cfop]"] = Codificar(produto.Cfop);
            dictionaryReplace["[und]"] = Codificar(produto.Unidade);
            dictionaryReplace["[qtd]"] = Utils.FormatarNumeroQuantidadeDanfe(produto.Quantidade);
            dictionaryReplace["[valorUnit]"] = Utils.FormatarNumero(produto.ValorUnitario);
            dictionaryReplace["[valorTot]"] = Utils.FormatarNumero(produto.ValorTotal);
            dictionaryReplace["[baseicms]"] = Utils.FormatarNumero(produto.BaseCalculo);
            dictionaryReplace["[valoricms]"] = Utils.FormatarNumero(produto.VIcms);
            // Optional IPI value and rate map to null when absent instead of failing on the cast.
            dictionaryReplace["[valoripi]"] = produto.ValorIpi != null ? Utils.FormatarNumero((decimal)produto.ValorIpi) : null;
            dictionaryReplace["[aliqicms]"] = Utils.FormatarNumero(produto.PIcms);
            dictionaryReplace["[aliqipi]"] = produto.PIpi != null ? Utils.FormatarNumero((decimal)produto.PIpi) : null;

            return Substituir(htmlTemplateLinha, dictionaryReplace);
        }

        /// <summary>
        /// Gate in front of Substituir: a null dictionary or an empty dictionary returns an empty
        /// string rather than the input HTML, so every caller must add at least one tag.
        /// </summary>
        private string LerTemplateEsubstituirTags(string nomeTemplate, Dictionary<string, string> dictionaryReplace)
        {
            if (dictionaryReplace == null)
                return string.Empty;

            // With at least one entry, the actual replacement is delegated to Substituir.
            if (dictionaryReplace.Any()) return Substituir(nomeTemplate, dictionaryReplace);

            return string.Empty;
        }



        #endregion



    }
}
