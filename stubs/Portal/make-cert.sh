#!/bin/bash
# Loopback HTTPS for the portal stand-in under Mono. A local CA (made once, in $PORTAL_CA_DIR or
# ~/.config/.mono/portal-ca) signs a certificate for DNS:localhost; cert-sync --user makes Mono
# trust the CA; HttpListener finds the certificate and key for port N in
# ~/.config/.mono/httplistener/N.cer and N.pvk. Usage: make-cert.sh [port]; prints the CA file.
set -e
port=${1:-8443}
ca=${PORTAL_CA_DIR:-$HOME/.config/.mono/portal-ca}
hl=$HOME/.config/.mono/httplistener
mkdir -p "$ca" "$hl"
if [ ! -f "$ca/ca.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout "$ca/ca.key" -out "$ca/ca.pem" \
    -subj "/CN=Portal stand-in local CA" -addext "basicConstraints=critical,CA:TRUE" \
    -addext "keyUsage=critical,keyCertSign,cRLSign" 2>/dev/null
  cert-sync --user "$ca/ca.pem" >/dev/null
fi
if [ ! -f "$hl/$port.cer" ] || [ "$ca/ca.pem" -nt "$hl/$port.cer" ]; then
  openssl req -newkey rsa:2048 -nodes -keyout "$ca/localhost.key" -out "$ca/localhost.csr" -subj "/CN=localhost" 2>/dev/null
  printf 'subjectAltName=DNS:localhost\nbasicConstraints=CA:FALSE\nextendedKeyUsage=serverAuth\n' > "$ca/localhost.ext"
  openssl x509 -req -in "$ca/localhost.csr" -CA "$ca/ca.pem" -CAkey "$ca/ca.key" -CAcreateserial \
    -days 825 -extfile "$ca/localhost.ext" -out "$ca/localhost.pem" 2>/dev/null
  openssl x509 -in "$ca/localhost.pem" -outform DER -out "$hl/$port.cer"
  openssl rsa -in "$ca/localhost.key" -outform PVK -pvk-none -out "$hl/$port.pvk" 2>/dev/null
fi
echo "$ca/ca.pem"
