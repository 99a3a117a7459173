// Stand-in for the NetBarcode package (not served by any registry here): the members that the
// DANFE calls, handing the Code 128 encoding and drawing on to ZXing.Net.
using System;
using System.Drawing.Imaging;
using System.IO;
using ZXing;
using ZXing.OneD;

namespace NetBarcode
{
    public enum Type
    {
        Code128B
    }

    public class Barcode
    {
        private readonly string _texto;

        public Barcode(string texto, Type tipo)
        {
            _texto = texto;
        }

        /// <summary>
        /// The bars as a PNG image, in base64.
        /// </summary>
        public string GetBase64Image()
        {
            var writer = new BarcodeWriter
            {
                Format = BarcodeFormat.CODE_128,
                Options = new Code128EncodingOptions { ForceCodesetB = true, Height = 50, Width = 400, Margin = 2, PureBarcode = true }
            };

            using (var imagem = writer.Write(_texto))
            using (var ms = new MemoryStream())
            {
                imagem.Save(ms, ImageFormat.Png);
                return Convert.ToBase64String(ms.ToArray());
            }
        }
    }
}
