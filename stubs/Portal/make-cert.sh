#!/bin/bash
# Loopback HTTPS for the portal stand-in under Mono. A local CA (made once, in $PORTAL_CA_DIR or
# ~/.config/.mono/portal-ca) signs a certificate for DNS:localhost and the update host's name
# (DNS:www.sync-updates.example, which the update dialog downloads from); cert-sync --user makes Mono
# trust the CA; HttpListener finds the certificate and key for port N in
# ~/.config/.mono/httplistener/N.cer and N.pvk. Usage: make-cert.sh [port]; prints the CA file.
# Mono cannot use a key whose private parts are shorter than their full length (a leading zero
# byte, about one key in sixty), so the key is made again until every part has its full length.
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
if [ ! -f "$hl/$port.cer" ] || [ "$ca/ca.pem" -nt "$hl/$port.cer" ] ||
   ! openssl x509 -inform DER -in "$hl/$port.cer" -noout -ext subjectAltName 2>/dev/null | grep -q www.sync-updates.example; then
  # bytes of each part of the key, leading zeros left out: 256 for the modulus and private exponent, 128 for the rest
  full='modulus 256 privateExponent 256 prime1 128 prime2 128 exponent1 128 exponent2 128 coefficient 128 '
  rm -f "$ca/localhost.key"
  until [ "$(openssl rsa -in "$ca/localhost.key" -text -noout 2>/dev/null | awk '
      /^[a-zA-Z0-9]+:/ { if (n) printf "%s %d ", n, b; n = ""; b = 0; z = 1 }
      /^[a-zA-Z0-9]+:$/ { n = substr($0, 1, length($0) - 1) }
      /^ / && n { c = split($0, h, ":"); for (i = 1; i <= c; i++) { x = h[i]; gsub(/ /, "", x); if (x == "") continue
                  if (z && x == "00") continue; z = 0; b++ } }
      END { if (n) printf "%s %d ", n, b }')" = "$full" ]; do
    openssl genrsa -out "$ca/localhost.key" 2048 2>/dev/null
  done
  openssl req -new -key "$ca/localhost.key" -out "$ca/localhost.csr" -subj "/CN=localhost"
  printf 'subjectAltName=DNS:localhost,DNS:www.sync-updates.example\nbasicConstraints=CA:FALSE\nextendedKeyUsage=serverAuth\n' > "$ca/localhost.ext"
  openssl x509 -req -in "$ca/localhost.csr" -CA "$ca/ca.pem" -CAkey "$ca/ca.key" -CAcreateserial \
    -days 825 -extfile "$ca/localhost.ext" -out "$ca/localhost.pem" 2>/dev/null
  openssl x509 -in "$ca/localhost.pem" -outform DER -out "$hl/$port.cer"
  openssl rsa -in "$ca/localhost.key" -outform PVK -pvk-none -out "$hl/$port.pvk" 2>/dev/null
fi
echo "$ca/ca.pem"
