using System;
using System.Collections.Generic;
using System.Linq;
using NFe.Danfe.Html.CrossCutting;
using NfeXml = global::NFe.Classes;

namespace NFe.Danfe.Html.Dominio
{
    /// <summary>
    /// What the DANFE prints, taken from the NF-e. Status and protocol come from the caller,
    /// since they live in the protocol beside the note and not in the note itself.
    /// </summary>
    public class DanfeNFe
    {
        /// <param name="logo">Image source for the issuer's logo; empty prints the built-in one.</param>
        /// <param name="dataEntSaida">Entry/exit date; null takes dhSaiEnt of the note.</param>
        /// <param name="creditos">Footer text, inserted as HTML.</param>
        public DanfeNFe(NfeXml.NFe nfe, Status status, string protocoloUso, string logo, DateTime? dataEntSaida, string creditos)
        {
            var inf = nfe.infNFe;
            var ide = inf.ide;
            var icmsTot = inf.total?.ICMSTot ?? new NfeXml.ICMSTot();

            NumNota = ide.nNF;
            SerieNota = ide.serie;
            Chave = (inf.Id ?? string.Empty).Replace("NFe", string.Empty);
            NatOperacao = ide.natOp;
            TipoOper = ide.tpNF;
            DataEmissao = ide.dhEmi.DateTime;
            DataEntSaida = dataEntSaida ?? ide.dhSaiEnt?.DateTime;
            // tpAmb 1 is production; 2 is homologation, which prints the test watermark.
            Producao = ide.tpAmb == "1";
            Status = status;
            ProtocoloUso = protocoloUso;
            IeSt = inf.emit.IEST;
            Creditos = creditos;

            Emitente = new Empresa
            {
                Nome = inf.emit.xNome,
                CnpjCpf = inf.emit.CNPJ ?? inf.emit.CPF,
                Ie = inf.emit.IE,
                Logo = logo,
                Endereco = CriarEndereco(inf.emit.enderEmit)
            };
            Destinatario = new Empresa
            {
                Nome = inf.dest?.xNome,
                CnpjCpf = inf.dest?.CNPJ ?? inf.dest?.CPF,
                Ie = inf.dest?.IE,
                Endereco = CriarEndereco(inf.dest?.enderDest)
            };

            var transp = inf.transp;
            if (transp?.transporta != null)
            {
                Transportadora = new Transportadora
                {
                    Nome = transp.transporta.xNome,
                    CnpjCpf = transp.transporta.CNPJ ?? transp.transporta.CPF,
                    Ie = transp.transporta.IE,
                    // modFrete 0 is freight paid by the issuer.
                    FretePorConta = transp.modFrete == "0" ? "Emitente" : "Destinatario",
                    CodAntt = transp.veicTransp?.RNTC,
                    Placa = transp.veicTransp?.placa,
                    Endereco = new Endereco { NomeEnd = transp.transporta.xEnder, Cidade = transp.transporta.xMun, Uf = transp.transporta.UF }
                };
            }

            Volumes = (transp?.vol ?? new List<NfeXml.vol>()).Select(v => new Volume
            {
                Quantidade = v.qVol ?? 0,
                Especie = v.esp,
                Marca = v.marca,
                NumeroVolume = v.nVol,
                PesoLiq = v.pesoL ?? 0,
                PesoBruto = v.pesoB ?? 0
            }).ToList();

            Imposto = new Imposto
            {
                vBCIMS = icmsTot.vBC,
                vICMS = icmsTot.vICMS,
                vBCICMSST = icmsTot.vBCST,
                vICMSST = icmsTot.vST,
                vProd = icmsTot.vProd,
                vFrete = icmsTot.vFrete,
                vSeg = icmsTot.vSeg,
                vDesc = icmsTot.vDesc,
                vOutro = icmsTot.vOutro,
                vIpi = icmsTot.vIPI,
                vNF = icmsTot.vNF,
                vTotTrib = icmsTot.vTotTrib,
                vPis = icmsTot.vPIS,
                vCofins = icmsTot.vCOFINS,
                vICMSUFRemet = icmsTot.vICMSUFRemet,
                vICMSUFDest = icmsTot.vICMSUFDest
            };

            var issqn = inf.total?.ISSQNtot;
            if (issqn != null)
                ISsqn = new Issqn { Im = inf.emit.IM, BaseCalculo = issqn.vBC, ValorIssqn = issqn.vISS };

            Faturas = (inf.cobr?.dup ?? new List<NfeXml.dup>())
                .Select(d => new Fatura { NumFatura = d.nDup, DataVencimento = d.dVenc, Valor = d.vDup })
                .ToList();

            Inf = new InformacoesAdicionais
            {
                InfComplementares = string.Join(" ", new[] { inf.infAdic?.infAdFisco, inf.infAdic?.infCpl }.Where(t => !string.IsNullOrWhiteSpace(t)))
            };

            Produtos = (inf.det ?? new List<NfeXml.det>()).Select(CriarProduto).ToList();
        }

        public string NumNota { get; }
        public string SerieNota { get; }
        public string Chave { get; }
        public string NatOperacao { get; }
        public string TipoOper { get; }
        public DateTime DataEmissao { get; }
        public DateTime? DataEntSaida { get; }
        public bool Producao { get; }
        public Status Status { get; }
        public string ProtocoloUso { get; }
        public string IeSt { get; }
        public string Creditos { get; }
        public Empresa Emitente { get; }
        public Empresa Destinatario { get; }
        public Transportadora Transportadora { get; }
        public Imposto Imposto { get; }
        public Issqn ISsqn { get; }
        public List<Fatura> Faturas { get; }
        public List<Volume> Volumes { get; }
        public InformacoesAdicionais Inf { get; }
        public List<Produto> Produtos { get; }

        private static Endereco CriarEndereco(NfeXml.enderecoNFe endereco)
        {
            if (endereco == null)
                return new Endereco();

            return new Endereco
            {
                NomeEnd = endereco.xLgr,
                Num = endereco.nro,
                Bairro = endereco.xBairro,
                Cidade = endereco.xMun,
                Uf = endereco.UF,
                Cep = endereco.CEP,
                Tel = endereco.fone
            };
        }

        private static Produto CriarProduto(NfeXml.det det)
        {
            var icms = det.imposto?.ICMS?.TipoICMS;
            var ipi = det.imposto?.IPI?.IPITrib;

            return new Produto
            {
                Codigo = det.prod.cProd,
                Descricao = det.prod.xProd ?? string.Empty,
                Ncm = det.prod.NCM,
                // The DANFE prints the origin followed by the CST, or by the CSOSN under the
                // Simples Nacional.
                Cst = icms == null ? string.Empty : icms.orig + (icms.CST ?? icms.CSOSN),
                Cfop = det.prod.CFOP,
                Unidade = det.prod.uCom,
                Quantidade = det.prod.qCom,
                ValorUnitario = det.prod.vUnCom,
                ValorTotal = det.prod.vProd,
                BaseCalculo = icms?.vBC ?? 0,
                VIcms = icms?.vICMS ?? 0,
                PIcms = icms?.pICMS ?? 0,
                ValorIpi = ipi?.vIPI,
                PIpi = ipi?.pIPI
            };
        }
    }

    public class Endereco
    {
        public string NomeEnd { get; set; }
        public string Num { get; set; }
        public string Bairro { get; set; }
        public string Cidade { get; set; }
        public string Uf { get; set; }
        public string Cep { get; set; }
        public string Tel { get; set; }
    }

    public class Empresa
    {
        public string Nome { get; set; }
        public string CnpjCpf { get; set; }
        public string Ie { get; set; }
        public string Logo { get; set; }
        public Endereco Endereco { get; set; }
    }

    public class Transportadora
    {
        public string Nome { get; set; }
        public string CnpjCpf { get; set; }
        public string Ie { get; set; }
        public string FretePorConta { get; set; }
        public string CodAntt { get; set; }
        public string Placa { get; set; }
        public Endereco Endereco { get; set; }
    }

    public class Volume
    {
        public decimal Quantidade { get; set; }
        public string Especie { get; set; }
        public string Marca { get; set; }
        public string NumeroVolume { get; set; }
        public decimal PesoLiq { get; set; }
        public decimal PesoBruto { get; set; }
    }

    public class Imposto
    {
        public decimal vBCIMS { get; set; }
        public decimal vICMS { get; set; }
        public decimal? vBCICMSST { get; set; }
        public decimal? vICMSST { get; set; }
        public decimal vProd { get; set; }
        public decimal vFrete { get; set; }
        public decimal vSeg { get; set; }
        public decimal vDesc { get; set; }
        public decimal vOutro { get; set; }
        public decimal vIpi { get; set; }
        public decimal vNF { get; set; }
        public decimal vTotTrib { get; set; }
        public decimal vPis { get; set; }
        public decimal vCofins { get; set; }
        public decimal? vICMSUFRemet { get; set; }
        public decimal? vICMSUFDest { get; set; }
    }

    public class Issqn
    {
        public string Im { get; set; }
        public decimal? BaseCalculo { get; set; }
        public decimal? ValorIssqn { get; set; }
    }

    public class Fatura
    {
        public string NumFatura { get; set; }
        public DateTime DataVencimento { get; set; }
        public decimal Valor { get; set; }
    }

    public class InformacoesAdicionais
    {
        public string InfComplementares { get; set; }
    }

    public class Produto
    {
        public string Codigo { get; set; }
        public string Descricao { get; set; }
        public string Ncm { get; set; }
        public string Cst { get; set; }
        public string Cfop { get; set; }
        public string Unidade { get; set; }
        public decimal Quantidade { get; set; }
        public decimal ValorUnitario { get; set; }
        public decimal ValorTotal { get; set; }
        public decimal BaseCalculo { get; set; }
        public decimal VIcms { get; set; }
        public decimal PIcms { get; set; }
        public decimal? ValorIpi { get; set; }
        public decimal? PIpi { get; set; }
    }
}
