#!/usr/bin/env bash
# Stand-in certificate for the SMTP stand-in's STARTTLS: makes a self-signed certificate for
# localhost with openssl (stubs/certificate/localhost.pfx, no password) and imports it into Mono's
# trust store for the current user with cert-sync, so that /usessl:yes accepts it. The PFX uses
# the older PKCS#12 ciphers, the ones that Mono reads.
set -euo pipefail
folder="$(cd "$(dirname "$0")" && pwd)/certificate"
mkdir -p "$folder"
if [ ! -f "$folder/localhost.pfx" ]; then
  # A subject of its own for each certificate: cert-sync files trusted certificates by a hash of
  # the subject, and drops a new one that shares the hash of one it already trusts.
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/O=CommandLineSMTP stand-in $(date +%s%N)/CN=localhost" \
    -addext "subjectAltName=DNS:localhost" \
    -keyout "$folder/localhost.key" -out "$folder/localhost.pem"
  openssl pkcs12 -export -inkey "$folder/localhost.key" -in "$folder/localhost.pem" \
    -out "$folder/localhost.pfx" -passout pass: -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
fi
cert-sync --user "$folder/localhost.pem"
