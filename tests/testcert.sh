#!/bin/bash
# A test certificate made in $1 goes with its key below each further XDG_CONFIG_HOME; prints
# its serial. No short D, DP, DQ or InverseQ: Mono loses such keys.
set -e
cd "$1"
until openssl req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -subj "/CN=Test Signer/emailAddress=signer@example.test" 2>/dev/null &&
    openssl rsa -in k.pem -outform DER -traditional | openssl asn1parse -inform DER | awk -F: '/INT/ && length($NF) !~ /^(2|6|256|512)$/ {exit 1}'; do :; done
openssl pkcs12 -export -in c.pem -inkey k.pem -out c.pfx -passout pass:p -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
for d in "${@:2}"; do
    XDG_CONFIG_HOME=$d certmgr -importKey -c -p p My c.pfx >/dev/null
    XDG_CONFIG_HOME=$d certmgr -add -c -p p My c.pfx >/dev/null
done
openssl x509 -in c.pem -noout -serial | cut -d= -f2
