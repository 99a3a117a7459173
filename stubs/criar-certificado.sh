#!/bin/bash
# Stand-in for the company's e-CNPJ certificate: makes a self-signed test certificate with the CNPJ in
# its subject and puts it, with its private key, into Mono's CurrentUser My store. Does nothing when
# the store already holds one for the CNPJ. Usage: stubs/criar-certificado.sh CNPJ [NAME]
set -e
cnpj=$1
nome=${2:-EMPRESA TESTE}
if certmgr -list -c My 2>/dev/null | grep -q ":$cnpj"; then exit 0; fi
dir=$(mktemp -d)
trap 'rm -rf "$dir"' EXIT
openssl req -x509 -newkey rsa:2048 -nodes -days 365 -subj "/C=BR/O=ICP-Brasil/OU=Certificado de teste/CN=$nome:$cnpj" \
  -keyout "$dir/chave.pem" -out "$dir/cert.pem" 2>/dev/null
# Mono reads PKCS#12 only in the legacy form.
openssl pkcs12 -export -inkey "$dir/chave.pem" -in "$dir/cert.pem" -out "$dir/cert.pfx" -passout pass:teste \
  -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
certmgr -importKey -c -p teste My "$dir/cert.pfx" >/dev/null
certmgr -add -c -p teste My "$dir/cert.pfx" >/dev/null
