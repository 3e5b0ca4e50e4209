#!/usr/bin/env bash
# Start command for trying the program as the portal opens it: builds if needed, installs the test
# certificates (certificates.sh) into a store of their own, starts the token service stand-in
# (TokenService) on 127.0.0.1 knowing both test holders, opens the program with the portal's link,
# and stops the service when the program ends. Without a display: xvfb-run -a stubs/start.sh
# Usage: stubs/start.sh [PORT]
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
port=${1:-8099}
cd "$root"
dotnet build Security.slnx -nologo -v q > /dev/null

demo=${TMPDIR:-/tmp}/zaltetro-demo
rm -rf "$demo"
export XDG_CONFIG_HOME=$demo/config
bash stubs/certificates.sh "$demo/files"

mono stubs/TokenService/bin/Debug/net48/TokenService.exe "$port" \
    "1712345678=JUAN CARLOS PEREZ LOPEZ" "0912345678=MARIA GOMEZ TORRES" &
service=$!
trap 'kill $service' EXIT
sleep 1
mono 003_ZaltetroFacturaEnLineaCertificat/src/bin/Debug/net48/Zaltetro.FacturaEnLinea.CertificateTool.exe \
    "elrorex://$(openssl rand -hex 8)?p1=120&p2=http://127.0.0.1:$port/tokenoperations.asmx&v=1.0.0"
