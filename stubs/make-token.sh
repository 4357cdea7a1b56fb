#!/usr/bin/env bash
# Stand-in for the USB signing token: makes a SoftHSM2 token (Debian softhsm2) holding one RSA-2048
# private key and its self-signed X.509 certificate under the same CKA_ID. Running it again is harmless.
# TOKEN_PIN (default 123456) is the user PIN; the demo data's Digital_Key_Password is the same.
set -eu
PIN=${TOKEN_PIN:-123456}
LABEL=${TOKEN_LABEL:-FocusToken}
MODULE=/usr/lib/softhsm/libsofthsm2.so
if softhsm2-util --show-slots | grep -q "Label:.*$LABEL"; then exit 0; fi
work=$(mktemp -d)
trap 'rm -rf "$work"' EXIT
softhsm2-util --init-token --free --label "$LABEL" --pin "$PIN" --so-pin "$PIN" >/dev/null
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=Focus Submitter Test Signer" \
    -keyout "$work/key.pem" -out "$work/cert.pem" 2>/dev/null
openssl x509 -in "$work/cert.pem" -outform DER -out "$work/cert.der"
openssl pkcs8 -topk8 -nocrypt -in "$work/key.pem" -out "$work/key.p8"
softhsm2-util --import "$work/key.p8" --token "$LABEL" --label signer --id 01 --pin "$PIN" >/dev/null
pkcs11-tool --module "$MODULE" --token-label "$LABEL" --login --pin "$PIN" \
    --write-object "$work/cert.der" --type cert --id 01 --label signer >/dev/null
echo "token $LABEL ready"
