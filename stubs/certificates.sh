#!/usr/bin/env bash
# Stand-in for the certification authorities and the holder's token: makes two test CAs
# ("SECURITY DATA" and "BANCO CENTRAL DEL ECUADOR"), each with its CRL and one holder certificate
# that carries its issuer's extensions, and installs them into Mono's stores of the current user
# ($XDG_CONFIG_HOME/.mono, ~/.config/.mono by default).
# Usage: certificates.sh DIR  (DIR gets the files: <ca>.crt, <ca>.crl, <ca>-holder.crt/.key/.pfx)
set -euo pipefail
dir=${1:?usage: certificates.sh DIR}
mkdir -p "$dir" && cd "$dir"
store=${XDG_CONFIG_HOME:-$HOME/.config}/.mono
mkdir -p "$store/new-certs/Trust"

# make NAME CA_SUBJECT ARC ID GIVEN_NAME SURNAME1 SURNAME2 COMPANY HOLDER_CN EMAIL
make() {
    local n=$1 arc=1.3.6.1.4.1.$3.3
    cat > "$n.cnf" <<CNF
[ ca ]
default_ca = ca_$n
[ ca_$n ]
database = $n.index
crlnumber = $n.crlnumber
default_md = sha256
crl_extensions = crl_ext
[ crl_ext ]
authorityKeyIdentifier = keyid:always
[ ca_ext ]
basicConstraints = critical, CA:TRUE
keyUsage = critical, keyCertSign, cRLSign
subjectKeyIdentifier = hash
[ holder_ext ]
basicConstraints = CA:FALSE
keyUsage = critical, digitalSignature, nonRepudiation
subjectKeyIdentifier = hash
authorityKeyIdentifier = keyid
subjectAltName = email:${10}
$arc.1 = ASN1:UTF8String:$4
$arc.2 = ASN1:UTF8String:$5
$arc.3 = ASN1:UTF8String:$6
$arc.4 = ASN1:UTF8String:$7
$arc.10 = ASN1:UTF8String:$8
$arc.11 = ASN1:UTF8String:C
CNF
    : > "$n.index"; echo 01 > "$n.crlnumber"
    openssl req -x509 -newkey rsa:2048 -nodes -keyout "$n.key" -out "$n.crt" -days 3650 \
        -subj "$2" -config "$n.cnf" -extensions ca_ext 2>/dev/null
    openssl ca -gencrl -config "$n.cnf" -keyfile "$n.key" -cert "$n.crt" -crldays 3650 -out "$n.crl.pem" 2>/dev/null
    openssl crl -in "$n.crl.pem" -outform DER -out "$n.crl"
    # Mono loses a stored key whose RSA numbers are shorter than their full length: draw again.
    until openssl genrsa -traditional -out "$n-holder.key" 2048 2>/dev/null && openssl asn1parse -in "$n-holder.key" |
        awk '/INTEGER/ { i++; sub(/.*l= */, ""); if (i > 3 && $1 + 0 < (i == 4 ? 256 : 128)) short = 1 } END { exit short }'; do :; done
    openssl req -new -key "$n-holder.key" -out "$n-holder.csr" \
        -subj "/C=EC/O=$8/CN=$9/emailAddress=${10}" 2>/dev/null
    openssl x509 -req -in "$n-holder.csr" -CA "$n.crt" -CAkey "$n.key" -set_serial "0x1$(openssl rand -hex 7)" \
        -days 730 -sha256 -extfile "$n.cnf" -extensions holder_ext -out "$n-holder.crt" 2>/dev/null
    openssl pkcs12 -export -in "$n-holder.crt" -inkey "$n-holder.key" -name "$9" -passout pass: \
        -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -out "$n-holder.pfx"
    certmgr -add -c Trust "$n.crt" > /dev/null
    certmgr -add -crl CA "$n.crl" > /dev/null
    cp "$n.crt" "$store/new-certs/Trust/$(openssl x509 -subject_hash -noout -in "$n.crt").0"
    certmgr -add -c My "$n-holder.crt" > /dev/null
    certmgr -importKey -c -p '' My "$n-holder.pfx" > /dev/null
}

make securitydata "/C=EC/O=SECURITY DATA S.A./CN=AUTORIDAD DE CERTIFICACION SECURITY DATA (PRUEBAS)" 37746 \
    1712345678 "JUAN CARLOS" PEREZ LOPEZ "EMPRESA DE PRUEBA S.A." "JUAN CARLOS PEREZ LOPEZ" juan.perez@example.com
make bce "/C=EC/O=BANCO CENTRAL DEL ECUADOR/CN=AC BANCO CENTRAL DEL ECUADOR (PRUEBAS)" 37947 \
    0912345678 MARIA GOMEZ TORRES "COMERCIAL EJEMPLO CIA. LTDA." "MARIA GOMEZ TORRES" maria.gomez@example.com
