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
# Mono's certmgr files the key under the certificate only when each of its private numbers has its
# full length (256 bytes, or 128 for the halves); about one key in twenty has a shorter one and would
# be stored apart, leaving the certificate without its key. Such a key is made again.
while :; do
  openssl genrsa -out "$dir/chave.pem" 2048 2>/dev/null
  openssl rsa -in "$dir/chave.pem" -traditional 2>/dev/null | openssl asn1parse \
    | awk -F: '/INTEGER/ && length($NF) > 6 && length($NF) != 512 && length($NF) != 256 { curto = 1 } END { exit curto }' && break
done
openssl req -x509 -new -key "$dir/chave.pem" -days 365 -subj "/C=BR/O=ICP-Brasil/OU=Certificado de teste/CN=$nome:$cnpj" \
  -out "$dir/cert.pem"
# Mono reads PKCS#12 only in the legacy form.
openssl pkcs12 -export -inkey "$dir/chave.pem" -in "$dir/cert.pem" -out "$dir/cert.pfx" -passout pass:teste \
  -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
certmgr -importKey -c -p teste My "$dir/cert.pfx" >/dev/null
certmgr -add -c -p teste My "$dir/cert.pfx" >/dev/null
