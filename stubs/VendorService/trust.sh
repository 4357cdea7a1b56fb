#!/usr/bin/env bash
# For the vendor service stand-in: makes its self-signed certificate for the vendor's host name (once),
# has the system and Mono trust it (cert-sync fills Mono's store), and points the
# name at this machine in /etc/hosts. Usage: trust.sh <folder for vendor.pfx>
set -eu
HOST=erp.vendor.example
dir=$1
mkdir -p "$dir"
if [ ! -f "$dir/vendor.pfx" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$HOST" -addext "subjectAltName=DNS:$HOST" \
      -keyout "$dir/vendor.key" -out "$dir/vendor.crt" 2>/dev/null
  openssl pkcs12 -export -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -inkey "$dir/vendor.key" -in "$dir/vendor.crt" -out "$dir/vendor.pfx"
  cp "$dir/vendor.crt" /usr/local/share/ca-certificates/vendor-stand-in.crt
  update-ca-certificates >/dev/null 2>&1
  cert-sync /etc/ssl/certs/ca-certificates.crt >/dev/null
fi
grep -q " $HOST\$" /etc/hosts || echo "127.0.0.1 $HOST" >> /etc/hosts
