#!/bin/bash
# Starts the program on this machine with its stand-ins: the distribution service stand-in on
# 127.0.0.1 (port $DISTDFE_PORTA, default 8085) serving stubs/DistDFe/documentos, the test
# certificate of CNPJ 12345678000190, chromium for the PDFs and the Run key of Mono's registry.
# Runs under Xvfb when there is no display.
set -e
raiz=$(cd "$(dirname "$0")/.." && pwd)
porta=${DISTDFE_PORTA:-8085}
dotnet build "$raiz/XWMonitorNFe.sln" -v q -nologo
saida=$raiz/src/XWMonitorNFe/bin/Debug/net48

"$raiz/stubs/criar-certificado.sh" 12345678000190 "EMPRESA DESTINATARIA TESTE LTDA"
# Windows always has this key; Mono's registry has it only once it is made.
mkdir -p ~/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/run
sed -i -e "s#\"NFeDistribuicaoDFeUrl\" value=\"[^\"]*\"#\"NFeDistribuicaoDFeUrl\" value=\"http://127.0.0.1:$porta/NFeDistribuicaoDFe/NFeDistribuicaoDFe.asmx\"#" \
  -e "s#\"NavegadorPdf\" value=\"[^\"]*\"#\"NavegadorPdf\" value=\"$raiz/stubs/chromium-pdf.sh\"#" "$saida/XWMonitorNFe.exe.config"

mono "$raiz/stubs/DistDFe/bin/Debug/net48/DistDFe.exe" "$porta" "$raiz/stubs/DistDFe/documentos" &
servico=$!
trap 'kill $servico' EXIT

cd "$saida"
if [ -n "$DISPLAY" ]; then
  mono XWMonitorNFe.exe
else
  xvfb-run -a -s "-screen 0 1600x1000x24" mono XWMonitorNFe.exe
fi
