// Stand-in for the NFe.Classes XML model (outside code that no registry here serves): the parts of
// the NF-e 4.00 layout that DanfeHtmlService and NFe.Danfe.Html read, mapped with XmlSerializer.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Serialization;

namespace NFe.Classes
{
    internal static class Layout
    {
        public const string Ns = "http://www.portalfiscal.inf.br/nfe";

        public static DateTimeOffset? Data(string texto)
        {
            DateTimeOffset valor;
            return DateTimeOffset.TryParse(texto, CultureInfo.InvariantCulture, DateTimeStyles.None, out valor) ? valor : (DateTimeOffset?)null;
        }
    }

    [XmlRoot("nfeProc", Namespace = Layout.Ns), XmlType(Namespace = Layout.Ns)]
    public class nfeProc
    {
        public NFe NFe { get; set; }
        public protNFe protNFe { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class NFe
    {
        public infNFe infNFe { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class infNFe
    {
        [XmlAttribute] public string Id { get; set; }
        public ide ide { get; set; }
        public emit emit { get; set; }
        public dest dest { get; set; }
        [XmlElement("det")] public List<det> det { get; set; }
        public total total { get; set; }
        public transp transp { get; set; }
        public cobr cobr { get; set; }
        public infAdic infAdic { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class ide
    {
        public string natOp { get; set; }
        public string serie { get; set; }
        public string nNF { get; set; }
        [XmlElement("dhEmi")] public string dhEmiTexto { get; set; }
        [XmlElement("dhSaiEnt")] public string dhSaiEntTexto { get; set; }
        public string tpNF { get; set; }
        public string tpAmb { get; set; }

        [XmlIgnore] public DateTimeOffset dhEmi => Layout.Data(dhEmiTexto) ?? DateTimeOffset.MinValue;
        [XmlIgnore] public DateTimeOffset? dhSaiEnt => Layout.Data(dhSaiEntTexto);
    }

    [XmlType(Namespace = Layout.Ns)]
    public class enderecoNFe
    {
        public string xLgr { get; set; }
        public string nro { get; set; }
        public string xBairro { get; set; }
        public string xMun { get; set; }
        public string UF { get; set; }
        public string CEP { get; set; }
        public string fone { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class emit
    {
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string xNome { get; set; }
        public enderecoNFe enderEmit { get; set; }
        public string IE { get; set; }
        public string IEST { get; set; }
        public string IM { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class dest
    {
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string xNome { get; set; }
        public enderecoNFe enderDest { get; set; }
        public string IE { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class det
    {
        public prod prod { get; set; }
        public imposto imposto { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class prod
    {
        public string cProd { get; set; }
        public string xProd { get; set; }
        public string NCM { get; set; }
        public string CFOP { get; set; }
        public string uCom { get; set; }
        public decimal qCom { get; set; }
        public decimal vUnCom { get; set; }
        public decimal vProd { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class imposto
    {
        public decimal vTotTrib { get; set; }
        public ICMS ICMS { get; set; }
        public IPI IPI { get; set; }
    }

    /// <summary>The ICMS group holds exactly one of its tax situations; each maps to ICMSBasico.</summary>
    [XmlType(Namespace = Layout.Ns)]
    public class ICMS
    {
        [XmlElement("ICMS00", typeof(ICMS00)), XmlElement("ICMS02", typeof(ICMS02)), XmlElement("ICMS10", typeof(ICMS10)),
         XmlElement("ICMS15", typeof(ICMS15)), XmlElement("ICMS20", typeof(ICMS20)), XmlElement("ICMS30", typeof(ICMS30)),
         XmlElement("ICMS40", typeof(ICMS40)), XmlElement("ICMS51", typeof(ICMS51)), XmlElement("ICMS53", typeof(ICMS53)),
         XmlElement("ICMS60", typeof(ICMS60)), XmlElement("ICMS61", typeof(ICMS61)), XmlElement("ICMS70", typeof(ICMS70)),
         XmlElement("ICMS90", typeof(ICMS90)), XmlElement("ICMSPart", typeof(ICMSPart)), XmlElement("ICMSST", typeof(ICMSST)),
         XmlElement("ICMSSN101", typeof(ICMSSN101)), XmlElement("ICMSSN102", typeof(ICMSSN102)), XmlElement("ICMSSN201", typeof(ICMSSN201)),
         XmlElement("ICMSSN202", typeof(ICMSSN202)), XmlElement("ICMSSN500", typeof(ICMSSN500)), XmlElement("ICMSSN900", typeof(ICMSSN900))]
        public ICMSBasico TipoICMS { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public abstract class ICMSBasico
    {
        public string orig { get; set; }
        public string CST { get; set; }
        public string CSOSN { get; set; }
        public decimal vBC { get; set; }
        public decimal pICMS { get; set; }
        public decimal vICMS { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)] public class ICMS00 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS02 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS10 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS15 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS20 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS30 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS40 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS51 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS53 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS60 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS61 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS70 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMS90 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSPart : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSST : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN101 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN102 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN201 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN202 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN500 : ICMSBasico { }
    [XmlType(Namespace = Layout.Ns)] public class ICMSSN900 : ICMSBasico { }

    [XmlType(Namespace = Layout.Ns)]
    public class IPI
    {
        public IPITrib IPITrib { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class IPITrib
    {
        public decimal? pIPI { get; set; }
        public decimal? vIPI { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class total
    {
        public ICMSTot ICMSTot { get; set; }
        public ISSQNtot ISSQNtot { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class ICMSTot
    {
        public decimal vBC { get; set; }
        public decimal vICMS { get; set; }
        public decimal? vICMSUFDest { get; set; }
        public decimal? vICMSUFRemet { get; set; }
        public decimal? vBCST { get; set; }
        public decimal? vST { get; set; }
        public decimal vProd { get; set; }
        public decimal vFrete { get; set; }
        public decimal vSeg { get; set; }
        public decimal vDesc { get; set; }
        public decimal vIPI { get; set; }
        public decimal vPIS { get; set; }
        public decimal vCOFINS { get; set; }
        public decimal vOutro { get; set; }
        public decimal vNF { get; set; }
        public decimal vTotTrib { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class ISSQNtot
    {
        public decimal? vBC { get; set; }
        public decimal? vISS { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class transp
    {
        public string modFrete { get; set; }
        public transporta transporta { get; set; }
        public veicTransp veicTransp { get; set; }
        [XmlElement("vol")] public List<vol> vol { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class transporta
    {
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string xNome { get; set; }
        public string IE { get; set; }
        public string xEnder { get; set; }
        public string xMun { get; set; }
        public string UF { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class veicTransp
    {
        public string placa { get; set; }
        public string UF { get; set; }
        public string RNTC { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class vol
    {
        public decimal? qVol { get; set; }
        public string esp { get; set; }
        public string marca { get; set; }
        public string nVol { get; set; }
        public decimal? pesoL { get; set; }
        public decimal? pesoB { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class cobr
    {
        [XmlElement("dup")] public List<dup> dup { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class dup
    {
        public string nDup { get; set; }
        [XmlElement("dVenc", DataType = "date")] public DateTime dVenc { get; set; }
        public decimal vDup { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class infAdic
    {
        public string infAdFisco { get; set; }
        public string infCpl { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class protNFe
    {
        public infProt infProt { get; set; }
    }

    [XmlType(Namespace = Layout.Ns)]
    public class infProt
    {
        [XmlElement("dhRecbto")] public string dhRecbtoTexto { get; set; }
        public string nProt { get; set; }
        public int cStat { get; set; }

        [XmlIgnore] public DateTimeOffset dhRecbto => Layout.Data(dhRecbtoTexto) ?? DateTimeOffset.MinValue;
    }
}
